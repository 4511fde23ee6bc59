using System;
using System.Windows.Forms;

namespace MelmeTia.Controls
{
    /// <summary>
    /// Plays back a selected recording (top panel), and from there starts a new recording, appends a take to
    /// this one, or quick-saves its index data.
    /// </summary>
    public class PlaybackControl : UserControl
    {
        private const short PLAYER = 0;

        public delegate void SoundLoadedEvent(object sender, SoundLoadedEventArgs e);
        public delegate void InitiateAppendEventHandler(object sender, RecordingInfoEventArgs e);

        public event EventHandler InitiateRecording;
        public event SoundLoadedEvent SoundLoaded;
        public event InitiateAppendEventHandler InitiateAppend;
        public event EventHandler QuickSave;

        private AudioDjStudio.AudioDjStudio audioDjStudio1;
        private Button playButton;
        private Button stopButton;
        private Button appendButton;
        private Button newButton;
        private Button saveButton;
        private Label positionLabel;
        private Timer positionTimer;
        private bool soundSystemReady;
        private int startPosition;

        public PlaybackControl()
        {
            InitializeComponent();
            BackColor = Utility.TraceGray4;
        }

        public string TrackingNumber { get; set; }

        private string FileName { get; set; }

        /// <summary>
        /// Loads the recording into the player, positioned at startPosition milliseconds; SoundLoaded follows.
        /// </summary>
        public void LoadFile(string fileName, int startPosition)
        {
            if (!soundSystemReady)
            {
                audioDjStudio1.InitSoundSystem(1, 0);
                soundSystemReady = true;
            }
            FileName = fileName;
            this.startPosition = startPosition;
            AudioDjStudio.enumErrorCodes result = audioDjStudio1.LoadSound(PLAYER, fileName);
            if (result != AudioDjStudio.enumErrorCodes.ERR_NOERROR)
            {
                Utility.AddToDiagnosticsLog("ERROR Inside PlaybackControl.LoadFile " + fileName + ":" + result);
                positionLabel.Text = "Unable to load recording";
            }
        }

        /// <summary>
        /// Stops playing and unloads the sound, so its file is free.
        /// </summary>
        public void ClearAudioSession()
        {
            positionTimer.Stop();
            if (soundSystemReady)
            {
                audioDjStudio1.CloseSound(PLAYER);
            }
            playButton.Text = "Play";
            positionLabel.Text = "00:00:00 / 00:00:00";
        }

        private static string FormatDuration(int milliseconds)
        {
            return TimeSpan.FromMilliseconds(milliseconds).ToString("hh\\:mm\\:ss");
        }

        private void ShowPosition()
        {
            positionLabel.Text = FormatDuration(audioDjStudio1.GetCurrentPos(PLAYER)) + " / " + FormatDuration(audioDjStudio1.GetSoundDuration(PLAYER));
        }

        private void audioDjStudio1_SoundLoaded(object sender, AudioDjStudio.PlayerEventArgs e)
        {
            if (startPosition > 0)
            {
                audioDjStudio1.SeekSound(PLAYER, startPosition);
            }
            ShowPosition();
            SoundLoaded?.Invoke(this, new SoundLoadedEventArgs(FormatDuration(audioDjStudio1.GetSoundDuration(PLAYER))));
        }

        private void audioDjStudio1_SoundDone(object sender, AudioDjStudio.PlayerEventArgs e)
        {
            positionTimer.Stop();
            playButton.Text = "Play";
            ShowPosition();
        }

        private void playButton_Click(object sender, EventArgs e)
        {
            switch (audioDjStudio1.GetPlayerStatus(PLAYER))
            {
                case AudioDjStudio.enumPlayerStatus.SOUND_PLAYING:
                    audioDjStudio1.PauseSound(PLAYER);
                    positionTimer.Stop();
                    playButton.Text = "Play";
                    break;
                case AudioDjStudio.enumPlayerStatus.SOUND_PAUSED:
                    audioDjStudio1.ResumeSound(PLAYER);
                    positionTimer.Start();
                    playButton.Text = "Pause";
                    break;
                case AudioDjStudio.enumPlayerStatus.SOUND_STOPPED:
                    audioDjStudio1.PlaySound(PLAYER);
                    positionTimer.Start();
                    playButton.Text = "Pause";
                    break;
            }
            ShowPosition();
        }

        private void stopButton_Click(object sender, EventArgs e)
        {
            audioDjStudio1.StopSound(PLAYER);
            positionTimer.Stop();
            playButton.Text = "Play";
            ShowPosition();
        }

        private void appendButton_Click(object sender, EventArgs e)
        {
            string fileName = FileName;
            ClearAudioSession();
            InitiateAppend?.Invoke(this, new RecordingInfoEventArgs(TrackingNumber, Name, fileName, string.Empty, string.Empty, true, null));
        }

        private void newButton_Click(object sender, EventArgs e)
        {
            ClearAudioSession();
            InitiateRecording?.Invoke(this, EventArgs.Empty);
        }

        private void saveButton_Click(object sender, EventArgs e)
        {
            QuickSave?.Invoke(this, EventArgs.Empty);
        }

        private void positionTimer_Tick(object sender, EventArgs e)
        {
            ShowPosition();
        }

        private void InitializeComponent()
        {
            this.audioDjStudio1 = new AudioDjStudio.AudioDjStudio();
            this.playButton = new System.Windows.Forms.Button();
            this.stopButton = new System.Windows.Forms.Button();
            this.appendButton = new System.Windows.Forms.Button();
            this.newButton = new System.Windows.Forms.Button();
            this.saveButton = new System.Windows.Forms.Button();
            this.positionLabel = new System.Windows.Forms.Label();
            this.positionTimer = new System.Windows.Forms.Timer();
            this.SuspendLayout();
            // 
            // audioDjStudio1
            // 
            this.audioDjStudio1.Location = new System.Drawing.Point(280, 60);
            this.audioDjStudio1.Name = "audioDjStudio1";
            this.audioDjStudio1.Size = new System.Drawing.Size(1, 1);
            this.audioDjStudio1.Visible = false;
            this.audioDjStudio1.SoundLoaded += new AudioDjStudio.AudioDjStudio.PlayerEventHandler(this.audioDjStudio1_SoundLoaded);
            this.audioDjStudio1.SoundDone += new AudioDjStudio.AudioDjStudio.PlayerEventHandler(this.audioDjStudio1_SoundDone);
            // 
            // playButton
            // 
            this.playButton.BackColor = Utility.TraceBlue;
            this.playButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.playButton.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold);
            this.playButton.ForeColor = System.Drawing.Color.White;
            this.playButton.Location = new System.Drawing.Point(4, 4);
            this.playButton.Margin = new System.Windows.Forms.Padding(1);
            this.playButton.Name = "playButton";
            this.playButton.Size = new System.Drawing.Size(50, 40);
            this.playButton.Text = "Play";
            this.playButton.Click += new System.EventHandler(this.playButton_Click);
            // 
            // stopButton
            // 
            this.stopButton.BackColor = Utility.TraceBlue;
            this.stopButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.stopButton.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold);
            this.stopButton.ForeColor = System.Drawing.Color.White;
            this.stopButton.Location = new System.Drawing.Point(56, 4);
            this.stopButton.Margin = new System.Windows.Forms.Padding(1);
            this.stopButton.Name = "stopButton";
            this.stopButton.Size = new System.Drawing.Size(50, 40);
            this.stopButton.Text = "Stop";
            this.stopButton.Click += new System.EventHandler(this.stopButton_Click);
            // 
            // appendButton
            // 
            this.appendButton.BackColor = Utility.TraceBlue;
            this.appendButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.appendButton.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold);
            this.appendButton.ForeColor = System.Drawing.Color.White;
            this.appendButton.Location = new System.Drawing.Point(108, 4);
            this.appendButton.Margin = new System.Windows.Forms.Padding(1);
            this.appendButton.Name = "appendButton";
            this.appendButton.Size = new System.Drawing.Size(50, 40);
            this.appendButton.Text = "Append";
            this.appendButton.Click += new System.EventHandler(this.appendButton_Click);
            // 
            // newButton
            // 
            this.newButton.BackColor = Utility.TraceBlue;
            this.newButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.newButton.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold);
            this.newButton.ForeColor = System.Drawing.Color.White;
            this.newButton.Location = new System.Drawing.Point(160, 4);
            this.newButton.Margin = new System.Windows.Forms.Padding(1);
            this.newButton.Name = "newButton";
            this.newButton.Size = new System.Drawing.Size(50, 40);
            this.newButton.Text = "New";
            this.newButton.Click += new System.EventHandler(this.newButton_Click);
            // 
            // saveButton
            // 
            this.saveButton.BackColor = Utility.TraceBlue;
            this.saveButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.saveButton.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold);
            this.saveButton.ForeColor = System.Drawing.Color.White;
            this.saveButton.Location = new System.Drawing.Point(212, 4);
            this.saveButton.Margin = new System.Windows.Forms.Padding(1);
            this.saveButton.Name = "saveButton";
            this.saveButton.Size = new System.Drawing.Size(50, 40);
            this.saveButton.Text = "Save";
            this.saveButton.Click += new System.EventHandler(this.saveButton_Click);
            // 
            // positionLabel
            // 
            this.positionLabel.Location = new System.Drawing.Point(4, 52);
            this.positionLabel.Name = "positionLabel";
            this.positionLabel.Size = new System.Drawing.Size(260, 18);
            this.positionLabel.Text = "00:00:00 / 00:00:00";
            // 
            // positionTimer
            // 
            this.positionTimer.Interval = 500;
            this.positionTimer.Tick += new System.EventHandler(this.positionTimer_Tick);
            // 
            // PlaybackControl
            // 
            this.Controls.Add(this.playButton);
            this.Controls.Add(this.stopButton);
            this.Controls.Add(this.appendButton);
            this.Controls.Add(this.newButton);
            this.Controls.Add(this.saveButton);
            this.Controls.Add(this.positionLabel);
            this.Controls.Add(this.audioDjStudio1);
            this.Margin = new System.Windows.Forms.Padding(1);
            this.Name = "playbackControl";
            this.Size = new System.Drawing.Size(268, 76);
            this.ResumeLayout(false);
        }
    }
}
