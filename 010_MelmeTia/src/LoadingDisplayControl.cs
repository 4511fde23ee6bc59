using System.Drawing;
using System.Windows.Forms;

namespace MelmeTia
{
    /// <summary>
    /// Shown in the lower panel while the indexing form, search results or a save are under way.
    /// </summary>
    public class LoadingDisplayControl : UserControl
    {
        private Label loadingLabel;

        public LoadingDisplayControl()
        {
            InitializeComponent();
            BackColor = Utility.TraceYellow4;
        }

        public void SetLoadingLabelText(string text)
        {
            loadingLabel.Text = text;
        }

        private void InitializeComponent()
        {
            loadingLabel = new Label();
            SuspendLayout();
            // 
            // loadingLabel
            // 
            loadingLabel.Dock = DockStyle.Fill;
            loadingLabel.Font = new Font("Microsoft Sans Serif", 9F, FontStyle.Bold);
            loadingLabel.ForeColor = Utility.TraceBlue;
            loadingLabel.Name = "loadingLabel";
            loadingLabel.Text = "Loading Please Wait...";
            loadingLabel.TextAlign = ContentAlignment.MiddleCenter;
            // 
            // LoadingDisplayControl
            // 
            Controls.Add(loadingLabel);
            Name = "loadingControl";
            Size = new Size(250, 300);
            ResumeLayout(false);
        }
    }
}
