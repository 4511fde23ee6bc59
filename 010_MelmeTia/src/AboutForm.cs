using System;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;

namespace MelmeTia
{
    /// <summary>
    /// Help › About: the program's name and version.
    /// </summary>
    public class AboutForm : Form
    {
        private Label productLabel;
        private Label versionLabel;
        private Button okButton;

        public AboutForm()
        {
            InitializeComponent();
            versionLabel.Text = "Version " + Assembly.GetExecutingAssembly().GetName().Version;
        }

        private void okButton_Click(object sender, EventArgs e)
        {
            Close();
        }

        private void InitializeComponent()
        {
            productLabel = new Label();
            versionLabel = new Label();
            okButton = new Button();
            SuspendLayout();
            // 
            // productLabel
            // 
            productLabel.Font = new Font("Microsoft Sans Serif", 10F, FontStyle.Bold);
            productLabel.Location = new Point(12, 15);
            productLabel.Name = "productLabel";
            productLabel.Size = new Size(270, 22);
            productLabel.Text = Utility.APPLICATION_NAME;
            // 
            // versionLabel
            // 
            versionLabel.Location = new Point(12, 45);
            versionLabel.Name = "versionLabel";
            versionLabel.Size = new Size(270, 20);
            // 
            // okButton
            // 
            okButton.BackColor = Utility.TraceBlue;
            okButton.DialogResult = DialogResult.OK;
            okButton.ForeColor = Color.White;
            okButton.Location = new Point(207, 78);
            okButton.Name = "okButton";
            okButton.Size = new Size(75, 23);
            okButton.Text = "OK";
            okButton.Click += new EventHandler(okButton_Click);
            // 
            // AboutForm
            // 
            AcceptButton = okButton;
            BackColor = Utility.TraceYellow4;
            ClientSize = new Size(294, 112);
            Controls.Add(productLabel);
            Controls.Add(versionLabel);
            Controls.Add(okButton);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "AboutForm";
            StartPosition = FormStartPosition.CenterParent;
            Text = "About " + Utility.APPLICATION_NAME;
            ResumeLayout(false);
        }
    }
}
