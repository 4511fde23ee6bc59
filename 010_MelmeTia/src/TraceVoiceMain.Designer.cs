using System.Windows.Forms;

namespace MelmeTia
{
    partial class TraceVoiceMain
    {
        #region Windows Form Designer generated code

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.office2010Theme1 = new Telerik.WinControls.Themes.Office2010SilverTheme();
            this.radMenu2 = new Telerik.WinControls.UI.RadMenu();
            this.radMenu1 = new Telerik.WinControls.UI.RadDropDownMenu(this.components);
            this.radMenuItemFile = new Telerik.WinControls.UI.RadMenuItem();
            this.radMenuItemSaveAll = new Telerik.WinControls.UI.RadMenuItem();
            this.radMenuItem1 = new Telerik.WinControls.UI.RadMenuItem();
            this.radMenuItemSendLogs = new Telerik.WinControls.UI.RadMenuItem();
            this.radMenuItemExit = new Telerik.WinControls.UI.RadMenuItem();
            this.radMenuItemTools = new Telerik.WinControls.UI.RadMenuItem();
            this.radMenuItemSettings = new Telerik.WinControls.UI.RadMenuItem();
            this.radMenuItemRecordingSourceList = new Telerik.WinControls.UI.RadMenuItem();
            this.radMenuItemPhone = new Telerik.WinControls.UI.RadMenuItem();
            this.radMenuItemMicrophone = new Telerik.WinControls.UI.RadMenuItem();
            this.radMenuToolsReset = new Telerik.WinControls.UI.RadMenuItem();
            this.radMenuItemView = new Telerik.WinControls.UI.RadMenuItem();
            this.radMenuItemViewMini = new Telerik.WinControls.UI.RadMenuItem();
            this.radMenuItemViewIndexing = new Telerik.WinControls.UI.RadMenuItem();
            this.radMenuItemViewFull = new Telerik.WinControls.UI.RadMenuItem();
            this.radMenuItemAbout = new Telerik.WinControls.UI.RadMenuItem();
            this.radMenuItemViewHelp = new Telerik.WinControls.UI.RadMenuItem();
            this.radMenuItemAboutNew = new Telerik.WinControls.UI.RadMenuItem();
            this.radMenuItemTellUsNew = new Telerik.WinControls.UI.RadMenuItem();
            this.toolsMenuItem = new Telerik.WinControls.UI.RadMenuItem();
            this.traceVoiceSettingsMenuItem = new Telerik.WinControls.UI.RadMenuItem();
            this.recordingSourceSelectionMenuItem = new Telerik.WinControls.UI.RadMenuItem();
            this.setAudioOutputMenuItem = new Telerik.WinControls.UI.RadMenuItem();
            this.viewModeMenuItem = new Telerik.WinControls.UI.RadMenuItem();
            this.miniModeMenuItem = new Telerik.WinControls.UI.RadMenuItem();
            this.indexingModeMenuItem = new Telerik.WinControls.UI.RadMenuItem();
            this.fullModeMenuItem = new Telerik.WinControls.UI.RadMenuItem();
            this.tellUsMenuItem = new Telerik.WinControls.UI.RadMenuItem();
            this.radMenuSeparatorItem1 = new Telerik.WinControls.UI.RadMenuSeparatorItem();
            this.radMenuSeparatorItem2 = new Telerik.WinControls.UI.RadMenuSeparatorItem();
            this.radMenuSeparatorItem3 = new Telerik.WinControls.UI.RadMenuSeparatorItem();
            this.radMenuSeparatorItem4 = new Telerik.WinControls.UI.RadMenuSeparatorItem();
            this.radPanel1 = new Telerik.WinControls.UI.RadPanel();
            this.topControlsPanel = new System.Windows.Forms.Panel();
            this.bottomControlsPanel = new System.Windows.Forms.Panel();
            this.rightPanel = new System.Windows.Forms.Panel();
            this.stackPanelRecordings = new MelmeTia.StackPanel();
            this.linePictureBox = new System.Windows.Forms.PictureBox();
            this.trackingNumberLabel = new System.Windows.Forms.Label();
            this.searchLinkLabel = new System.Windows.Forms.LinkLabel();
            this.notificationLinkLabel = new System.Windows.Forms.LinkLabel();
            this.removeIndexedPatient = new System.Windows.Forms.LinkLabel();
            this.traceVoiceToolTip = new System.Windows.Forms.ToolTip(this.components);
            this.audioSoundEditor1 = new AudioSoundEditor.AudioSoundEditor();
            ((System.ComponentModel.ISupportInitialize)(this.radMenu2)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radPanel1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.linePictureBox)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.radPanel1.SuspendLayout();
            this.rightPanel.SuspendLayout();
            this.SuspendLayout();
            // 
            // radMenu2
            // 
            this.object_5302d3f6_0e4b_43ea_afb6_8f623cdd46f4 = this.radMenu2.RootElement;
            this.radMenu2.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.radMenuItemFile,
            this.radMenuItemTools,
            this.radMenuItemView,
            this.radMenuItemAbout});
            this.radMenu2.Location = new System.Drawing.Point(0, 0);
            this.radMenu2.Name = "radMenu2";
            this.radMenu2.Size = new System.Drawing.Size(455, 24);
            this.radMenu2.TabIndex = 0;
            this.radMenu2.ThemeName = "Office2010Silver";
            // 
            // radMenu1
            // 
            this.radMenu1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolsMenuItem,
            this.viewModeMenuItem,
            this.tellUsMenuItem});
            this.radMenu1.Name = "radMenu1";
            // 
            // radMenuItemFile
            // 
            this.radMenuItemFile.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.radMenuItemSaveAll,
            this.radMenuItem1,
            this.radMenuItemSendLogs,
            this.radMenuSeparatorItem1,
            this.radMenuItemExit});
            this.radMenuItemFile.Name = "radMenuItemFile";
            this.radMenuItemFile.Text = "File";
            // 
            // radMenuItemSaveAll
            // 
            this.radMenuItemSaveAll.Name = "radMenuItemSaveAll";
            this.radMenuItemSaveAll.Text = "Save All";
            this.radMenuItemSaveAll.Click += new System.EventHandler(this.radMenuItemSaveAll_Click);
            // 
            // radMenuItem1
            // 
            this.radMenuItem1.Name = "radMenuItem1";
            this.radMenuItem1.Text = "Export";
            this.radMenuItem1.Click += new System.EventHandler(this.radMenuItemExport_Click);
            // 
            // radMenuItemSendLogs
            // 
            this.radMenuItemSendLogs.Name = "radMenuItemSendLogs";
            this.radMenuItemSendLogs.Text = "Send Logs";
            this.radMenuItemSendLogs.Click += new System.EventHandler(this.radMenuItemSendLogs_Click);
            // 
            // radMenuItemExit
            // 
            this.radMenuItemExit.Name = "radMenuItemExit";
            this.radMenuItemExit.Text = "Exit";
            this.radMenuItemExit.Click += new System.EventHandler(this.radMenuItemExit_Click);
            // 
            // radMenuItemTools
            // 
            this.radMenuItemTools.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.radMenuItemSettings,
            this.radMenuItemRecordingSourceList,
            this.radMenuSeparatorItem2,
            this.radMenuToolsReset});
            this.radMenuItemTools.Name = "radMenuItemTools";
            this.radMenuItemTools.Text = "Tools";
            // 
            // radMenuItemSettings
            // 
            this.radMenuItemSettings.Name = "radMenuItemSettings";
            this.radMenuItemSettings.Text = "Settings";
            this.radMenuItemSettings.Click += new System.EventHandler(this.radMenuItemSettings_Click);
            // 
            // radMenuItemRecordingSourceList
            // 
            this.radMenuItemRecordingSourceList.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.radMenuItemPhone,
            this.radMenuItemMicrophone});
            this.radMenuItemRecordingSourceList.Name = "radMenuItemRecordingSourceList";
            this.radMenuItemRecordingSourceList.Text = "Recording Source";
            // 
            // radMenuItemPhone
            // 
            this.radMenuItemPhone.Name = "radMenuItemPhone";
            this.radMenuItemPhone.Text = "Phone";
            this.radMenuItemPhone.Click += new System.EventHandler(this.radMenuItemPhone_Click);
            // 
            // radMenuItemMicrophone
            // 
            this.radMenuItemMicrophone.Name = "radMenuItemMicrophone";
            this.radMenuItemMicrophone.Text = "Microphone";
            this.radMenuItemMicrophone.Click += new System.EventHandler(this.radMenuItemMicrophone_Click);
            // 
            // radMenuToolsReset
            // 
            this.radMenuToolsReset.Name = "radMenuToolsReset";
            this.radMenuToolsReset.Text = "Reset";
            this.radMenuToolsReset.Click += new System.EventHandler(this.radMenuToolsReset_Click);
            // 
            // radMenuItemView
            // 
            this.radMenuItemView.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.radMenuItemViewMini,
            this.radMenuItemViewIndexing,
            this.radMenuItemViewFull});
            this.radMenuItemView.Name = "radMenuItemView";
            this.radMenuItemView.Text = "View";
            // 
            // radMenuItemViewMini
            // 
            this.radMenuItemViewMini.Name = "radMenuItemViewMini";
            this.radMenuItemViewMini.Text = "Mini";
            this.radMenuItemViewMini.Click += new System.EventHandler(this.radMenuItemViewMini_Click);
            // 
            // radMenuItemViewIndexing
            // 
            this.radMenuItemViewIndexing.Name = "radMenuItemViewIndexing";
            this.radMenuItemViewIndexing.Text = "Indexing";
            this.radMenuItemViewIndexing.Click += new System.EventHandler(this.radMenuItemViewIndexing_Click);
            // 
            // radMenuItemViewFull
            // 
            this.radMenuItemViewFull.Name = "radMenuItemViewFull";
            this.radMenuItemViewFull.Text = "Full";
            this.radMenuItemViewFull.Click += new System.EventHandler(this.radMenuItemViewFull_Click);
            // 
            // radMenuItemAbout
            // 
            this.radMenuItemAbout.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.radMenuItemViewHelp,
            this.radMenuSeparatorItem3,
            this.radMenuItemAboutNew,
            this.radMenuSeparatorItem4,
            this.radMenuItemTellUsNew});
            this.radMenuItemAbout.Name = "radMenuItemAbout";
            this.radMenuItemAbout.Text = "Help";
            // 
            // radMenuItemViewHelp
            // 
            this.radMenuItemViewHelp.Name = "radMenuItemViewHelp";
            this.radMenuItemViewHelp.Text = "Help";
            this.radMenuItemViewHelp.Click += new System.EventHandler(this.radMenuItemViewHelp_Click);
            // 
            // radMenuItemAboutNew
            // 
            this.radMenuItemAboutNew.Name = "radMenuItemAboutNew";
            this.radMenuItemAboutNew.Text = "About";
            this.radMenuItemAboutNew.Click += new System.EventHandler(this.radMenuItemAbout_Click);
            // 
            // radMenuItemTellUsNew
            // 
            this.radMenuItemTellUsNew.Name = "radMenuItemTellUsNew";
            this.radMenuItemTellUsNew.Text = "Tell Us!";
            this.radMenuItemTellUsNew.Click += new System.EventHandler(this.radMenuItemTellUs_Click);
            // 
            // toolsMenuItem
            // 
            this.toolsMenuItem.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.traceVoiceSettingsMenuItem,
            this.recordingSourceSelectionMenuItem,
            this.setAudioOutputMenuItem});
            this.toolsMenuItem.Name = "toolsMenuItem";
            this.toolsMenuItem.Text = "Tools";
            // 
            // traceVoiceSettingsMenuItem
            // 
            this.traceVoiceSettingsMenuItem.Name = "traceVoiceSettingsMenuItem";
            this.traceVoiceSettingsMenuItem.Text = "Settings";
            this.traceVoiceSettingsMenuItem.Click += new System.EventHandler(this.radMenuItemSettings_Click);
            // 
            // recordingSourceSelectionMenuItem
            // 
            this.recordingSourceSelectionMenuItem.Name = "recordingSourceSelectionMenuItem";
            this.recordingSourceSelectionMenuItem.Text = "Recording Source";
            // 
            // setAudioOutputMenuItem
            // 
            this.setAudioOutputMenuItem.Name = "setAudioOutputMenuItem";
            this.setAudioOutputMenuItem.Text = "Audio Output";
            // 
            // viewModeMenuItem
            // 
            this.viewModeMenuItem.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.miniModeMenuItem,
            this.indexingModeMenuItem,
            this.fullModeMenuItem});
            this.viewModeMenuItem.Name = "viewModeMenuItem";
            this.viewModeMenuItem.Text = "View Mode";
            // 
            // miniModeMenuItem
            // 
            this.miniModeMenuItem.Name = "miniModeMenuItem";
            this.miniModeMenuItem.Text = "Mini";
            this.miniModeMenuItem.Click += new System.EventHandler(this.miniModeMenuItem_Click);
            // 
            // indexingModeMenuItem
            // 
            this.indexingModeMenuItem.Name = "indexingModeMenuItem";
            this.indexingModeMenuItem.Text = "Indexing";
            this.indexingModeMenuItem.Click += new System.EventHandler(this.indexingModeMenuItem_Click);
            // 
            // fullModeMenuItem
            // 
            this.fullModeMenuItem.Name = "fullModeMenuItem";
            this.fullModeMenuItem.Text = "Full";
            this.fullModeMenuItem.Click += new System.EventHandler(this.fullModeMenuItem_Click);
            // 
            // tellUsMenuItem
            // 
            this.tellUsMenuItem.Name = "tellUsMenuItem";
            this.tellUsMenuItem.Text = "Tell Us!";
            this.tellUsMenuItem.Click += new System.EventHandler(this.radMenuItemTellUs_Click);
            this.radMenuSeparatorItem1.Name = "radMenuSeparatorItem1";
            this.radMenuSeparatorItem2.Name = "radMenuSeparatorItem2";
            this.radMenuSeparatorItem3.Name = "radMenuSeparatorItem3";
            this.radMenuSeparatorItem4.Name = "radMenuSeparatorItem4";
            // 
            // topControlsPanel
            // 
            this.topControlsPanel.Location = new System.Drawing.Point(0, 0);
            this.topControlsPanel.Name = "topControlsPanel";
            this.topControlsPanel.Size = new System.Drawing.Size(262, 90);
            this.topControlsPanel.TabIndex = 1;
            // 
            // linePictureBox
            // 
            this.linePictureBox.Location = new System.Drawing.Point(2, 91);
            this.linePictureBox.Name = "linePictureBox";
            this.linePictureBox.Size = new System.Drawing.Size(258, 2);
            this.linePictureBox.TabStop = false;
            // 
            // trackingNumberLabel
            // 
            this.trackingNumberLabel.Cursor = System.Windows.Forms.Cursors.Hand;
            this.trackingNumberLabel.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold);
            this.trackingNumberLabel.Location = new System.Drawing.Point(2, 96);
            this.trackingNumberLabel.Name = "trackingNumberLabel";
            this.trackingNumberLabel.Size = new System.Drawing.Size(140, 15);
            this.trackingNumberLabel.TabIndex = 2;
            this.traceVoiceToolTip.SetToolTip(this.trackingNumberLabel, "Click to copy the tracking number");
            this.trackingNumberLabel.Click += new System.EventHandler(this.trackingNumberLabel_Click);
            // 
            // searchLinkLabel
            // 
            this.searchLinkLabel.Location = new System.Drawing.Point(150, 96);
            this.searchLinkLabel.Name = "searchLinkLabel";
            this.searchLinkLabel.Size = new System.Drawing.Size(50, 15);
            this.searchLinkLabel.TabIndex = 3;
            this.searchLinkLabel.TabStop = true;
            this.searchLinkLabel.Text = "Search";
            this.traceVoiceToolTip.SetToolTip(this.searchLinkLabel, "Search patients by the indexing fields (Ctrl+F)");
            this.searchLinkLabel.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.searchLinkLabel_LinkClicked);
            // 
            // notificationLinkLabel
            // 
            this.notificationLinkLabel.Location = new System.Drawing.Point(204, 96);
            this.notificationLinkLabel.Name = "notificationLinkLabel";
            this.notificationLinkLabel.Size = new System.Drawing.Size(50, 15);
            this.notificationLinkLabel.TabIndex = 4;
            this.notificationLinkLabel.TabStop = true;
            this.notificationLinkLabel.Text = "Notify";
            this.traceVoiceToolTip.SetToolTip(this.notificationLinkLabel, "Choose who is notified of this recording");
            this.notificationLinkLabel.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.notifyLinkLabel_LinkClicked);
            // 
            // removeIndexedPatient
            // 
            this.removeIndexedPatient.Location = new System.Drawing.Point(2, 113);
            this.removeIndexedPatient.Name = "removeIndexedPatient";
            this.removeIndexedPatient.Size = new System.Drawing.Size(160, 15);
            this.removeIndexedPatient.TabIndex = 5;
            this.removeIndexedPatient.TabStop = true;
            this.removeIndexedPatient.Text = "Remove indexed patient";
            this.removeIndexedPatient.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.removeIndexedPatient_LinkClicked);
            // 
            // bottomControlsPanel
            // 
            this.bottomControlsPanel.AutoScroll = true;
            this.bottomControlsPanel.Location = new System.Drawing.Point(0, 130);
            this.bottomControlsPanel.Name = "bottomControlsPanel";
            this.bottomControlsPanel.Size = new System.Drawing.Size(262, 300);
            this.bottomControlsPanel.TabIndex = 6;
            // 
            // stackPanelRecordings
            // 
            this.stackPanelRecordings.AutoScroll = true;
            this.stackPanelRecordings.Location = new System.Drawing.Point(0, 0);
            this.stackPanelRecordings.Name = "indexingPanel";
            this.stackPanelRecordings.Size = new System.Drawing.Size(184, 435);
            this.stackPanelRecordings.TabIndex = 0;
            // 
            // rightPanel
            // 
            this.rightPanel.Controls.Add(this.stackPanelRecordings);
            this.rightPanel.Location = new System.Drawing.Point(264, 0);
            this.rightPanel.Name = "rightPanel";
            this.rightPanel.Size = new System.Drawing.Size(210, 435);
            this.rightPanel.TabIndex = 7;
            // 
            // audioSoundEditor1
            // 
            this.audioSoundEditor1.Location = new System.Drawing.Point(0, 0);
            this.audioSoundEditor1.Name = "audioSoundEditor1";
            this.audioSoundEditor1.Size = new System.Drawing.Size(1, 1);
            this.audioSoundEditor1.TabIndex = 8;
            this.audioSoundEditor1.Visible = false;
            this.audioSoundEditor1.SoundLoadingDone += new AudioSoundEditor.AudioSoundEditor.SoundLoadingDoneEventHandler(this.audioSoundEditor1_SoundLoadingDone);
            this.audioSoundEditor1.SoundExportDone += new AudioSoundEditor.AudioSoundEditor.SoundExportDoneEventHandler(this.audioSoundEditor1_SoundExportDone);
            // 
            // radPanel1
            // 
            this.radPanel1.Controls.Add(this.topControlsPanel);
            this.radPanel1.Controls.Add(this.linePictureBox);
            this.radPanel1.Controls.Add(this.trackingNumberLabel);
            this.radPanel1.Controls.Add(this.searchLinkLabel);
            this.radPanel1.Controls.Add(this.notificationLinkLabel);
            this.radPanel1.Controls.Add(this.removeIndexedPatient);
            this.radPanel1.Controls.Add(this.bottomControlsPanel);
            this.radPanel1.Controls.Add(this.rightPanel);
            this.radPanel1.Controls.Add(this.audioSoundEditor1);
            this.radPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.radPanel1.Name = "radPanel1";
            this.radPanel1.TabIndex = 1;
            // 
            // TraceVoiceMain
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.ClientSize = new System.Drawing.Size(455, 471);
            this.Controls.Add(this.radPanel1);
            this.Controls.Add(this.radMenu2);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.KeyPreview = true;
            this.MainMenuStrip = this.radMenu2;
            this.MaximizeBox = false;
            this.Name = "TraceVoiceMain";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Trace Voice On Demand";
            this.ThemeName = "Office2010Silver";
            this.Initialized += new System.EventHandler(this.TraceVoiceMain_Initialized);
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.TraceVoiceMain_FormClosing);
            this.Load += new System.EventHandler(this.TraceVoiceMain_Load);
            this.Shown += new System.EventHandler(this.TraceVoiceMain_Shown);
            this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.TraceVoiceMain_KeyDown);
            ((System.ComponentModel.ISupportInitialize)(this.radMenu2)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radPanel1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.linePictureBox)).EndInit();
            this.rightPanel.ResumeLayout(false);
            this.radPanel1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion
    }
}
