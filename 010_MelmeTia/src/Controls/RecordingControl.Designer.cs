namespace MelmeTia.Controls {
    partial class RecordingControl {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing) {
            if (disposing && (components != null)) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        private void InitializeComponent() {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(RecordingControl));
            this.lblWaveForm = new System.Windows.Forms.Label();
            this.statusLabel = new Telerik.WinControls.UI.RadLabel();
            this.audioDjStudio1 = new AudioDjStudio.AudioDjStudio();
            this.audioSoundRecorder1 = new AudioSoundRecorder.AudioSoundRecorder();
            this.playMessageButton = new Telerik.WinControls.UI.RadButton();
            this.newButton = new Telerik.WinControls.UI.RadButton();
            this.pauseButton = new Telerik.WinControls.UI.RadButton();
            this.recordButton = new Telerik.WinControls.UI.RadButton();
            this.durationPanel = new System.Windows.Forms.Panel();
            this.durationLabel = new System.Windows.Forms.Label();
            this.audioSoundEditor1 = new AudioSoundEditor.AudioSoundEditor();
            this.roundRectShape1 = new Telerik.WinControls.RoundRectShape(this.components);
            ((System.ComponentModel.ISupportInitialize)(this.statusLabel)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.playMessageButton)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.newButton)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pauseButton)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.recordButton)).BeginInit();
            this.durationPanel.SuspendLayout();
            this.SuspendLayout();
            // 
            // lblWaveForm
            // 
            this.lblWaveForm.BackColor = System.Drawing.Color.Black;
            this.lblWaveForm.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lblWaveForm.Location = new System.Drawing.Point(4, 53);
            this.lblWaveForm.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
            this.lblWaveForm.Name = "lblWaveForm";
            this.lblWaveForm.Size = new System.Drawing.Size(330, 39);
            this.lblWaveForm.TabIndex = 12;
            // 
            // statusLabel
            // 
            this.statusLabel.BackColor = System.Drawing.Color.Chartreuse;
            this.statusLabel.Font = new System.Drawing.Font("Segoe UI", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.statusLabel.ForeColor = System.Drawing.Color.Black;
            this.statusLabel.Location = new System.Drawing.Point(4, 25);
            this.statusLabel.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
            this.statusLabel.Name = "statusLabel";
            this.statusLabel.Size = new System.Drawing.Size(49, 24);
            this.statusLabel.TabIndex = 11;
            this.statusLabel.Text = "Ready";
            // 
            // audioDjStudio1
            // 
            this.audioDjStudio1.Fader = ((AudioDjStudio.FaderObject)(resources.GetObject("audioDjStudio1.Fader")));
            this.audioDjStudio1.LastError = default(AudioDjStudio.enumErrorCodes);
            this.audioDjStudio1.Location = new System.Drawing.Point(37, 100);
            this.audioDjStudio1.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
            this.audioDjStudio1.Name = "audioDjStudio1";
            this.audioDjStudio1.Size = new System.Drawing.Size(48, 48);
            this.audioDjStudio1.TabIndex = 63;
            // 
            // audioSoundRecorder1
            // 
            this.audioSoundRecorder1.EncodeAacCustomString = null;
            this.audioSoundRecorder1.EncodeAacMode = default(AudioSoundRecorder.enumAacEncodeModes);
            this.audioSoundRecorder1.EncodeAacQuality = 0F;
            this.audioSoundRecorder1.EncodeAacWrapInMP4 = false;
            this.audioSoundRecorder1.EncodeFormatForCdRipping = AudioSoundRecorder.enumEncodingFormats.ENCODING_FORMAT_WAV;
            this.audioSoundRecorder1.EncodeFormatForExporting = AudioSoundRecorder.enumEncodingFormats.ENCODING_FORMAT_WAV;
            this.audioSoundRecorder1.EncodeFormatForRecording = AudioSoundRecorder.enumEncodingFormats.ENCODING_FORMAT_WAV;
            this.audioSoundRecorder1.EncodeMp3ABR = 0;
            this.audioSoundRecorder1.EncodeMp3CBR = 0;
            this.audioSoundRecorder1.EncodeMp3CustomString = null;
            this.audioSoundRecorder1.EncodeMp3Downmix = false;
            this.audioSoundRecorder1.EncodeMp3Mode = default(AudioSoundRecorder.enumMp3EncodeModes);
            this.audioSoundRecorder1.EncodeMp3Presets = default(AudioSoundRecorder.enumMp3EncodePresets);
            this.audioSoundRecorder1.EncodeOggBitrate = -1;
            this.audioSoundRecorder1.EncodeOggCustomString = "";
            this.audioSoundRecorder1.EncodeOggDownmix = false;
            this.audioSoundRecorder1.EncodeOggMode = default(AudioSoundRecorder.enumOggEncodeModes);
            this.audioSoundRecorder1.EncodeOggQuality = 3F;
            this.audioSoundRecorder1.EncodeOggResampleFreq = -1;
            this.audioSoundRecorder1.EncodeWmaCBR = -1;
            this.audioSoundRecorder1.EncodeWmaMode = default(AudioSoundRecorder.enumWmaEncodeModes);
            this.audioSoundRecorder1.EncodeWmaVBRQuality = 100;
            this.audioSoundRecorder1.Location = new System.Drawing.Point(237, 100);
            this.audioSoundRecorder1.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
            this.audioSoundRecorder1.Name = "audioSoundRecorder1";
            this.audioSoundRecorder1.SilenceThreshold = ((short)(0));
            this.audioSoundRecorder1.Size = new System.Drawing.Size(48, 48);
            this.audioSoundRecorder1.TabIndex = 64;
            this.audioSoundRecorder1.RecordingStarted += new AudioSoundRecorder.AudioSoundRecorder.EventHandler(this.audioSoundRecorder1_RecordingStarted);
            this.audioSoundRecorder1.RecordingAudibleData += new AudioSoundRecorder.AudioSoundRecorder.EventHandler(this.audioSoundRecorder1_RecordingAudibleData);
            this.audioSoundRecorder1.RecordingSilentData += new AudioSoundRecorder.AudioSoundRecorder.EventHandler(this.audioSoundRecorder1_RecordingSilentData);
            this.audioSoundRecorder1.RecordingPaused += new AudioSoundRecorder.AudioSoundRecorder.EventHandler(this.audioSoundRecorder1_RecordingPaused);
            this.audioSoundRecorder1.RecordingResumed += new AudioSoundRecorder.AudioSoundRecorder.EventHandler(this.audioSoundRecorder1_RecordingResumed);
            this.audioSoundRecorder1.RecordingStopped += new AudioSoundRecorder.AudioSoundRecorder.RecordingStoppedEventHandler(this.audioSoundRecorder1_RecordingStopped);
            this.audioSoundRecorder1.RecordingDuration += new AudioSoundRecorder.AudioSoundRecorder.RecordingDurationEventHandler(this.audioSoundRecorder1_RecordingDuration);
            this.audioSoundRecorder1.RecordingFinalizationDone += new AudioSoundRecorder.AudioSoundRecorder.RecordingFinalizationDoneEventHandler(this.audioSoundRecorder1_RecordingFinalizationDone);
            this.audioSoundRecorder1.InputFormatsAvailable += new AudioSoundRecorder.AudioSoundRecorder.EventHandler(this.audioSoundRecorder1_InputFormatsAvailable);
            // 
            // playMessageButton
            // 
            this.playMessageButton.Image = ((System.Drawing.Image)(resources.GetObject("playMessageButton.Image")));
            this.playMessageButton.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.playMessageButton.Location = new System.Drawing.Point(233, 4);
            this.playMessageButton.Margin = new System.Windows.Forms.Padding(1);
            this.playMessageButton.Name = "playMessageButton";
            this.playMessageButton.Size = new System.Drawing.Size(52, 47);
            this.playMessageButton.TabIndex = 62;
            this.playMessageButton.Text = "Msg";
            this.playMessageButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText;
            this.playMessageButton.Click += new System.EventHandler(this.playMessageButton_Click);
            ((Telerik.WinControls.UI.RadButtonElement)(this.playMessageButton.GetChildAt(0))).Image = ((System.Drawing.Image)(resources.GetObject("resource.Image")));
            ((Telerik.WinControls.UI.RadButtonElement)(this.playMessageButton.GetChildAt(0))).TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText;
            ((Telerik.WinControls.UI.RadButtonElement)(this.playMessageButton.GetChildAt(0))).ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            ((Telerik.WinControls.UI.RadButtonElement)(this.playMessageButton.GetChildAt(0))).Text = "Msg";
            ((Telerik.WinControls.UI.RadButtonElement)(this.playMessageButton.GetChildAt(0))).ForeColor = System.Drawing.Color.White;
            ((Telerik.WinControls.UI.RadButtonElement)(this.playMessageButton.GetChildAt(0))).Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            ((Telerik.WinControls.UI.RadButtonElement)(this.playMessageButton.GetChildAt(0))).Shape = null;
            ((Telerik.WinControls.Primitives.FillPrimitive)(this.playMessageButton.GetChildAt(0).GetChildAt(0))).GradientStyle = Telerik.WinControls.GradientStyles.Solid;
            ((Telerik.WinControls.Primitives.FillPrimitive)(this.playMessageButton.GetChildAt(0).GetChildAt(0))).BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(94)))), ((int)(((byte)(147)))), ((int)(((byte)(201)))));
            // 
            // newButton
            // 
            this.newButton.Image = ((System.Drawing.Image)(resources.GetObject("newButton.Image")));
            this.newButton.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.newButton.Location = new System.Drawing.Point(180, 4);
            this.newButton.Margin = new System.Windows.Forms.Padding(1);
            this.newButton.Name = "newButton";
            this.newButton.Size = new System.Drawing.Size(51, 47);
            this.newButton.TabIndex = 60;
            this.newButton.Text = "New";
            this.newButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText;
            this.newButton.Click += new System.EventHandler(this.newButton_Click);
            ((Telerik.WinControls.UI.RadButtonElement)(this.newButton.GetChildAt(0))).Image = ((System.Drawing.Image)(resources.GetObject("resource.Image1")));
            ((Telerik.WinControls.UI.RadButtonElement)(this.newButton.GetChildAt(0))).TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText;
            ((Telerik.WinControls.UI.RadButtonElement)(this.newButton.GetChildAt(0))).ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            ((Telerik.WinControls.UI.RadButtonElement)(this.newButton.GetChildAt(0))).Text = "New";
            ((Telerik.WinControls.UI.RadButtonElement)(this.newButton.GetChildAt(0))).ForeColor = System.Drawing.Color.White;
            ((Telerik.WinControls.UI.RadButtonElement)(this.newButton.GetChildAt(0))).Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            ((Telerik.WinControls.UI.RadButtonElement)(this.newButton.GetChildAt(0))).Shape = null;
            ((Telerik.WinControls.Primitives.FillPrimitive)(this.newButton.GetChildAt(0).GetChildAt(0))).GradientStyle = Telerik.WinControls.GradientStyles.Solid;
            ((Telerik.WinControls.Primitives.FillPrimitive)(this.newButton.GetChildAt(0).GetChildAt(0))).BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(94)))), ((int)(((byte)(147)))), ((int)(((byte)(201)))));
            // 
            // pauseButton
            // 
            this.pauseButton.Image = ((System.Drawing.Image)(resources.GetObject("pauseButton.Image")));
            this.pauseButton.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.pauseButton.Location = new System.Drawing.Point(125, 4);
            this.pauseButton.Margin = new System.Windows.Forms.Padding(1);
            this.pauseButton.Name = "pauseButton";
            this.pauseButton.Size = new System.Drawing.Size(53, 47);
            this.pauseButton.TabIndex = 59;
            this.pauseButton.Text = "Pause";
            this.pauseButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText;
            this.pauseButton.Click += new System.EventHandler(this.pauseButton_Click);
            ((Telerik.WinControls.UI.RadButtonElement)(this.pauseButton.GetChildAt(0))).Image = ((System.Drawing.Image)(resources.GetObject("resource.Image2")));
            ((Telerik.WinControls.UI.RadButtonElement)(this.pauseButton.GetChildAt(0))).TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText;
            ((Telerik.WinControls.UI.RadButtonElement)(this.pauseButton.GetChildAt(0))).ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            ((Telerik.WinControls.UI.RadButtonElement)(this.pauseButton.GetChildAt(0))).Text = "Pause";
            ((Telerik.WinControls.UI.RadButtonElement)(this.pauseButton.GetChildAt(0))).ForeColor = System.Drawing.Color.White;
            ((Telerik.WinControls.UI.RadButtonElement)(this.pauseButton.GetChildAt(0))).Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            ((Telerik.WinControls.UI.RadButtonElement)(this.pauseButton.GetChildAt(0))).Shape = null;
            ((Telerik.WinControls.Primitives.FillPrimitive)(this.pauseButton.GetChildAt(0).GetChildAt(0))).GradientStyle = Telerik.WinControls.GradientStyles.Solid;
            ((Telerik.WinControls.Primitives.FillPrimitive)(this.pauseButton.GetChildAt(0).GetChildAt(0))).BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(94)))), ((int)(((byte)(147)))), ((int)(((byte)(201)))));
            // 
            // recordButton
            // 
            this.recordButton.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.recordButton.Image = ((System.Drawing.Image)(resources.GetObject("recordButton.Image")));
            this.recordButton.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.recordButton.Location = new System.Drawing.Point(74, 4);
            this.recordButton.Margin = new System.Windows.Forms.Padding(1);
            this.recordButton.Name = "recordButton";
            this.recordButton.Size = new System.Drawing.Size(49, 47);
            this.recordButton.TabIndex = 58;
            this.recordButton.Text = "Rec";
            this.recordButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText;
            this.recordButton.Click += new System.EventHandler(this.recordButton_Click);
            ((Telerik.WinControls.UI.RadButtonElement)(this.recordButton.GetChildAt(0))).Image = ((System.Drawing.Image)(resources.GetObject("resource.Image3")));
            ((Telerik.WinControls.UI.RadButtonElement)(this.recordButton.GetChildAt(0))).TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText;
            ((Telerik.WinControls.UI.RadButtonElement)(this.recordButton.GetChildAt(0))).ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            ((Telerik.WinControls.UI.RadButtonElement)(this.recordButton.GetChildAt(0))).Text = "Rec";
            ((Telerik.WinControls.UI.RadButtonElement)(this.recordButton.GetChildAt(0))).ForeColor = System.Drawing.Color.White;
            ((Telerik.WinControls.UI.RadButtonElement)(this.recordButton.GetChildAt(0))).Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            ((Telerik.WinControls.UI.RadButtonElement)(this.recordButton.GetChildAt(0))).Shape = null;
            ((Telerik.WinControls.Primitives.FillPrimitive)(this.recordButton.GetChildAt(0).GetChildAt(0))).GradientStyle = Telerik.WinControls.GradientStyles.Solid;
            ((Telerik.WinControls.Primitives.FillPrimitive)(this.recordButton.GetChildAt(0).GetChildAt(0))).ForeColor = System.Drawing.Color.White;
            ((Telerik.WinControls.Primitives.FillPrimitive)(this.recordButton.GetChildAt(0).GetChildAt(0))).BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(94)))), ((int)(((byte)(147)))), ((int)(((byte)(201)))));
            // 
            // durationPanel
            // 
            this.durationPanel.Controls.Add(this.durationLabel);
            this.durationPanel.Location = new System.Drawing.Point(0, 4);
            this.durationPanel.Margin = new System.Windows.Forms.Padding(2);
            this.durationPanel.Name = "durationPanel";
            this.durationPanel.Size = new System.Drawing.Size(71, 22);
            this.durationPanel.TabIndex = 66;
            // 
            // durationLabel
            // 
            this.durationLabel.AutoSize = true;
            this.durationLabel.Font = new System.Drawing.Font("Microsoft Sans Serif", 8F);
            this.durationLabel.ForeColor = System.Drawing.Color.Black;
            this.durationLabel.Location = new System.Drawing.Point(0, 0);
            this.durationLabel.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.durationLabel.Name = "durationLabel";
            this.durationLabel.Size = new System.Drawing.Size(0, 17);
            this.durationLabel.TabIndex = 0;
            // 
            // audioSoundEditor1
            // 
            this.audioSoundEditor1.Location = new System.Drawing.Point(153, 101);
            this.audioSoundEditor1.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
            this.audioSoundEditor1.Name = "audioSoundEditor1";
            this.audioSoundEditor1.Size = new System.Drawing.Size(48, 48);
            this.audioSoundEditor1.TabIndex = 67;
            // 
            // RecordingControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 16F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.White;
            this.Controls.Add(this.audioSoundEditor1);
            this.Controls.Add(this.durationPanel);
            this.Controls.Add(this.audioSoundRecorder1);
            this.Controls.Add(this.audioDjStudio1);
            this.Controls.Add(this.playMessageButton);
            this.Controls.Add(this.newButton);
            this.Controls.Add(this.pauseButton);
            this.Controls.Add(this.lblWaveForm);
            this.Controls.Add(this.statusLabel);
            this.Controls.Add(this.recordButton);
            this.Margin = new System.Windows.Forms.Padding(1);
            this.Name = "RecordingControl";
            this.Size = new System.Drawing.Size(340, 106);
            this.Load += new System.EventHandler(this.RecordingControl_Load);
            ((System.ComponentModel.ISupportInitialize)(this.statusLabel)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.playMessageButton)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.newButton)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pauseButton)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.recordButton)).EndInit();
            this.durationPanel.ResumeLayout(false);
            this.durationPanel.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.Label lblWaveForm;
        private Telerik.WinControls.UI.RadLabel statusLabel;
        private Telerik.WinControls.UI.RadButton playMessageButton;
        private Telerik.WinControls.UI.RadButton newButton;
        private Telerik.WinControls.UI.RadButton recordButton;
        private Telerik.WinControls.UI.RadButton pauseButton;
        private AudioDjStudio.AudioDjStudio audioDjStudio1;
        private AudioSoundRecorder.AudioSoundRecorder audioSoundRecorder1;
        private System.Windows.Forms.Panel durationPanel;
        private System.Windows.Forms.Label durationLabel;
        private AudioSoundEditor.AudioSoundEditor audioSoundEditor1;
        private Telerik.WinControls.RoundRectShape roundRectShape1;
    }
}
