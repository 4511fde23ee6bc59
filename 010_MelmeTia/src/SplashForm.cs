using System.Drawing;
using System.Windows.Forms;

namespace MelmeTia
{
    /// <summary>
    /// Shown on its own thread (TraceVoiceMain.BeginSplashScreen) while the main window loads.
    /// </summary>
    public class SplashForm : Form
    {
        private Label titleLabel;
        private Label statusLabel;

        public SplashForm()
        {
            InitializeComponent();
        }

        private void InitializeComponent()
        {
            titleLabel = new Label();
            statusLabel = new Label();
            SuspendLayout();
            // 
            // titleLabel
            // 
            titleLabel.Font = new Font("Microsoft Sans Serif", 14F, FontStyle.Bold);
            titleLabel.ForeColor = Color.White;
            titleLabel.Location = new Point(10, 30);
            titleLabel.Name = "titleLabel";
            titleLabel.Size = new Size(340, 30);
            titleLabel.Text = Utility.APPLICATION_NAME;
            titleLabel.TextAlign = ContentAlignment.MiddleCenter;
            // 
            // statusLabel
            // 
            statusLabel.ForeColor = Color.White;
            statusLabel.Location = new Point(10, 80);
            statusLabel.Name = "statusLabel";
            statusLabel.Size = new Size(340, 20);
            statusLabel.Text = "Loading Please Wait...";
            statusLabel.TextAlign = ContentAlignment.MiddleCenter;
            // 
            // SplashForm
            // 
            BackColor = Utility.TraceBlue;
            ClientSize = new Size(360, 130);
            Controls.Add(titleLabel);
            Controls.Add(statusLabel);
            FormBorderStyle = FormBorderStyle.None;
            Name = "SplashForm";
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterScreen;
            Text = Utility.APPLICATION_NAME;
            TopMost = true;
            ResumeLayout(false);
        }
    }
}
