using System;
using System.IO;
using System.Windows.Forms;
using Telerik.WinControls.UI;
using LandaRen.TraceVoice.Lib;

namespace MelmeTia.Controls
{
    /// <summary>
    /// One recording in the recordings list: tracking number (selects it), patient, account number, date and
    /// status, with delete, quick-save and save icons shown while it is selected.
    /// </summary>
    public class RecordingInfoControl : UserControl
    {
        public delegate void RecordingInfoControlEventHandler(object sender, RecordingInfoEventArgs e);

        public event RecordingInfoControlEventHandler RecordingSelected;
        public event EventHandler SaveSelected;
        public event EventHandler QuickSave;
        public event EventHandler ResetViewToDefault;

        public RadPanel infoPanel;
        public LinkLabel trackingNumberLink;
        public Label nameLabel;
        public Label accountNumberLabel;
        public Label createdDateLabel;
        public Label statusLabel;
        private PictureBox deletePictureBox;
        private PictureBox saveLocalPictureBox;
        private PictureBox saveFinalPictureBox;
        private ToolTip toolTip;

        public RecordingInfoControl()
        {
            InitializeComponent();
        }

        public string TrackingNumber { get; set; }

        /// <summary>
        /// The recording's file: its data file, or for an offline recording its encrypted sound file.
        /// </summary>
        public string RecordingFilePath { get; set; }

        public bool IsSaved { get; set; }

        public string UserID { get; set; }

        public string RecordingDurationWithPauses { get; set; }

        public string RecordingDurationWithoutPauses { get; set; }

        public void SetStatusText(string status)
        {
            statusLabel.Text = status;
        }

        private void trackingNumberLink_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            RecordingSelected?.Invoke(this, new RecordingInfoEventArgs(TrackingNumber, Name, RecordingFilePath, RecordingDurationWithPauses, RecordingDurationWithoutPauses, false, null) { IsSaved = IsSaved });
        }

        private void saveFinalPictureBox_Click(object sender, EventArgs e)
        {
            SaveSelected?.Invoke(this, EventArgs.Empty);
        }

        private void saveLocalPictureBox_Click(object sender, EventArgs e)
        {
            QuickSave?.Invoke(this, EventArgs.Empty);
        }

        private void deletePictureBox_Click(object sender, EventArgs e)
        {
            if (MessageBox.Show("Are you sure you wish to delete this recording?", Utility.APPLICATION_NAME, MessageBoxButtons.YesNo, MessageBoxIcon.Question) != DialogResult.Yes)
            {
                return;
            }
            DeleteRecordingFiles();
            ResetViewToDefault?.Invoke(this, EventArgs.Empty);
        }

        private void DeleteRecordingFiles()
        {
            try
            {
                if (string.IsNullOrEmpty(TrackingNumber))
                {
                    // An offline recording has no tracking number: only its own files go.
                    File.Delete(RecordingFilePath);
                    File.Delete(Path.ChangeExtension(RecordingFilePath, null) + "_data.enc");
                    return;
                }
                foreach (FileInfo recordingFile in UserManager.GetUserWorkingFolder(UserID).GetFiles(TrackingNumber + "_*"))
                {
                    recordingFile.Delete();
                }
                Utility.AddToDiagnosticsLog("Inside RecordingInfoControl deleted recording " + TrackingNumber);
            }
            catch (Exception ex)
            {
                Utility.AddToDiagnosticsLog("ERROR Inside RecordingInfoControl deleting recording " + TrackingNumber + ":" + ex.Message);
            }
        }

        private void InitializeComponent()
        {
            this.infoPanel = new Telerik.WinControls.UI.RadPanel();
            this.trackingNumberLink = new System.Windows.Forms.LinkLabel();
            this.nameLabel = new System.Windows.Forms.Label();
            this.accountNumberLabel = new System.Windows.Forms.Label();
            this.createdDateLabel = new System.Windows.Forms.Label();
            this.statusLabel = new System.Windows.Forms.Label();
            this.deletePictureBox = new System.Windows.Forms.PictureBox();
            this.saveLocalPictureBox = new System.Windows.Forms.PictureBox();
            this.saveFinalPictureBox = new System.Windows.Forms.PictureBox();
            this.toolTip = new System.Windows.Forms.ToolTip();
            this.infoPanel.SuspendLayout();
            this.SuspendLayout();
            // 
            // trackingNumberLink
            // 
            this.trackingNumberLink.Location = new System.Drawing.Point(2, 2);
            this.trackingNumberLink.Name = "trackingNumberLink";
            this.trackingNumberLink.Size = new System.Drawing.Size(110, 15);
            this.trackingNumberLink.LinkColor = Utility.TraceBlue;
            this.trackingNumberLink.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.trackingNumberLink_LinkClicked);
            // 
            // statusLabel
            // 
            this.statusLabel.Location = new System.Drawing.Point(112, 2);
            this.statusLabel.Name = "statusLabel";
            this.statusLabel.Size = new System.Drawing.Size(66, 15);
            this.statusLabel.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // nameLabel
            // 
            this.nameLabel.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold);
            this.nameLabel.Location = new System.Drawing.Point(2, 18);
            this.nameLabel.Name = "nameLabel";
            this.nameLabel.Size = new System.Drawing.Size(176, 15);
            // 
            // accountNumberLabel
            // 
            this.accountNumberLabel.Location = new System.Drawing.Point(2, 34);
            this.accountNumberLabel.Name = "accountNumberLabel";
            this.accountNumberLabel.Size = new System.Drawing.Size(176, 15);
            // 
            // createdDateLabel
            // 
            this.createdDateLabel.Location = new System.Drawing.Point(2, 50);
            this.createdDateLabel.Name = "createdDateLabel";
            this.createdDateLabel.Size = new System.Drawing.Size(116, 15);
            // 
            // deletePictureBox
            // 
            this.deletePictureBox.BackColor = System.Drawing.Color.IndianRed;
            this.deletePictureBox.Cursor = System.Windows.Forms.Cursors.Hand;
            this.deletePictureBox.Location = new System.Drawing.Point(120, 50);
            this.deletePictureBox.Name = "deletePictureBox";
            this.deletePictureBox.Size = new System.Drawing.Size(16, 16);
            this.deletePictureBox.Visible = false;
            this.toolTip.SetToolTip(this.deletePictureBox, "Delete recording");
            this.deletePictureBox.Click += new System.EventHandler(this.deletePictureBox_Click);
            // 
            // saveLocalPictureBox
            // 
            this.saveLocalPictureBox.BackColor = Utility.TraceYellow;
            this.saveLocalPictureBox.Cursor = System.Windows.Forms.Cursors.Hand;
            this.saveLocalPictureBox.Location = new System.Drawing.Point(140, 50);
            this.saveLocalPictureBox.Name = "saveLocalPictureBox";
            this.saveLocalPictureBox.Size = new System.Drawing.Size(16, 16);
            this.saveLocalPictureBox.Visible = false;
            this.toolTip.SetToolTip(this.saveLocalPictureBox, "Quick save");
            this.saveLocalPictureBox.Click += new System.EventHandler(this.saveLocalPictureBox_Click);
            // 
            // saveFinalPictureBox
            // 
            this.saveFinalPictureBox.BackColor = Utility.TraceBlue;
            this.saveFinalPictureBox.Cursor = System.Windows.Forms.Cursors.Hand;
            this.saveFinalPictureBox.Location = new System.Drawing.Point(160, 50);
            this.saveFinalPictureBox.Name = "saveFinalPictureBox";
            this.saveFinalPictureBox.Size = new System.Drawing.Size(16, 16);
            this.saveFinalPictureBox.Visible = false;
            this.toolTip.SetToolTip(this.saveFinalPictureBox, "Save to server");
            this.saveFinalPictureBox.Click += new System.EventHandler(this.saveFinalPictureBox_Click);
            // 
            // infoPanel
            // 
            this.infoPanel.Controls.Add(this.trackingNumberLink);
            this.infoPanel.Controls.Add(this.statusLabel);
            this.infoPanel.Controls.Add(this.nameLabel);
            this.infoPanel.Controls.Add(this.accountNumberLabel);
            this.infoPanel.Controls.Add(this.createdDateLabel);
            this.infoPanel.Controls.Add(this.deletePictureBox);
            this.infoPanel.Controls.Add(this.saveLocalPictureBox);
            this.infoPanel.Controls.Add(this.saveFinalPictureBox);
            this.infoPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.infoPanel.Name = "infoPanel";
            // 
            // RecordingInfoControl
            // 
            this.Controls.Add(this.infoPanel);
            this.Margin = new System.Windows.Forms.Padding(0, 0, 0, 1);
            this.Size = new System.Drawing.Size(180, 70);
            this.infoPanel.ResumeLayout(false);
            this.ResumeLayout(false);
        }
    }
}
