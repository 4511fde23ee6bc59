using System;
using System.Drawing;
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

        private static PictureBox BuildIcon(string name, Color color, int left)
        {
            return new PictureBox
            {
                BackColor = color,
                Cursor = Cursors.Hand,
                Location = new Point(left, 50),
                Name = name,
                Size = new Size(16, 16),
                Visible = false
            };
        }

        private void InitializeComponent()
        {
            infoPanel = new RadPanel();
            trackingNumberLink = new LinkLabel();
            nameLabel = new Label();
            accountNumberLabel = new Label();
            createdDateLabel = new Label();
            statusLabel = new Label();
            deletePictureBox = BuildIcon("deletePictureBox", Color.IndianRed, 120);
            saveLocalPictureBox = BuildIcon("saveLocalPictureBox", Utility.TraceYellow, 140);
            saveFinalPictureBox = BuildIcon("saveFinalPictureBox", Utility.TraceBlue, 160);
            toolTip = new ToolTip();
            infoPanel.SuspendLayout();
            SuspendLayout();
            // 
            // trackingNumberLink
            // 
            trackingNumberLink.Location = new Point(2, 2);
            trackingNumberLink.Name = "trackingNumberLink";
            trackingNumberLink.Size = new Size(110, 15);
            trackingNumberLink.LinkColor = Utility.TraceBlue;
            trackingNumberLink.LinkClicked += new LinkLabelLinkClickedEventHandler(trackingNumberLink_LinkClicked);
            // 
            // statusLabel
            // 
            statusLabel.Location = new Point(112, 2);
            statusLabel.Name = "statusLabel";
            statusLabel.Size = new Size(66, 15);
            statusLabel.TextAlign = ContentAlignment.TopRight;
            // 
            // nameLabel
            // 
            nameLabel.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold);
            nameLabel.Location = new Point(2, 18);
            nameLabel.Name = "nameLabel";
            nameLabel.Size = new Size(176, 15);
            // 
            // accountNumberLabel
            // 
            accountNumberLabel.Location = new Point(2, 34);
            accountNumberLabel.Name = "accountNumberLabel";
            accountNumberLabel.Size = new Size(176, 15);
            // 
            // createdDateLabel
            // 
            createdDateLabel.Location = new Point(2, 50);
            createdDateLabel.Name = "createdDateLabel";
            createdDateLabel.Size = new Size(116, 15);
            // 
            // icons
            // 
            deletePictureBox.Click += new EventHandler(deletePictureBox_Click);
            saveLocalPictureBox.Click += new EventHandler(saveLocalPictureBox_Click);
            saveFinalPictureBox.Click += new EventHandler(saveFinalPictureBox_Click);
            toolTip.SetToolTip(deletePictureBox, "Delete recording");
            toolTip.SetToolTip(saveLocalPictureBox, "Quick save");
            toolTip.SetToolTip(saveFinalPictureBox, "Save to server");
            // 
            // infoPanel
            // 
            infoPanel.Controls.Add(trackingNumberLink);
            infoPanel.Controls.Add(statusLabel);
            infoPanel.Controls.Add(nameLabel);
            infoPanel.Controls.Add(accountNumberLabel);
            infoPanel.Controls.Add(createdDateLabel);
            infoPanel.Controls.Add(deletePictureBox);
            infoPanel.Controls.Add(saveLocalPictureBox);
            infoPanel.Controls.Add(saveFinalPictureBox);
            infoPanel.Dock = DockStyle.Fill;
            infoPanel.Name = "infoPanel";
            // 
            // RecordingInfoControl
            // 
            Controls.Add(infoPanel);
            Margin = new Padding(0, 0, 0, 1);
            Size = new Size(180, 70);
            infoPanel.ResumeLayout(false);
            ResumeLayout(false);
        }
    }
}
