/*
 * Shows a web page in an embedded browser inside a Telerik form with an Exit button. Callers set
 * FormTitle, FormUrl and CurrentUser before the form loads. The Load handler then supplies a
 * default title, builds a feedback URL from the user's encrypted ID when no URL was given, and
 * navigates the browser.
 */
using Telerik.WinControls.UI;
using System;
using System.Web;
using System.Windows.Forms;

using LandaRen.Core.Utilities;

namespace MelmeTia
{
    public class WebViewForm : RadForm
    {
        private System.ComponentModel.IContainer components;
        private Button exitButton;
        private WebBrowser webBrowser;

        #region  Properties

        public string FormTitle { get; set; }
        public string FormUrl { get; set; }
        public LandaRen.TraceVoice.Lib.User CurrentUser { get; set; }
        #endregion

        public WebViewForm()
        {
            InitializeComponent();

            BackColor = Utility.TraceYellow4;
            exitButton.BackColor = Utility.TraceBlue;
        }

        private void WebViewForm_Load(object sender, EventArgs e)
        {
            if (string.IsNullOrEmpty(FormTitle))
            {
                FormTitle = Utility.APPLICATION_NAME + " - Tell Us!";
            }

            Text = FormTitle;

            if (string.IsNullOrEmpty(FormUrl))
            {
                // With no URL given, CurrentUser must be set, because its UserID is encrypted and
                // URL-encoded into the query string.
                FormUrl = string.Format("http://www.feedback-portal.example/feedback/index.cfm?data={0}", HttpUtility.UrlEncode(Encryption.Encrypt(CurrentUser.UserID, "FEEDBACK_ENCRYPTION_KEY_PLACEHOLDER", true)));
                webBrowser.Navigate(FormUrl);
            }
            else if (FormUrl.Contains("TVTemp"))
            {
                // A non-empty URL is navigated only when it contains TVTemp; any other URL leaves
                // the browser blank.
                Uri webPage = new Uri(FormUrl);
                webBrowser.Navigate(webPage);
            }
        }

        #region  Buttons


        private void exitButton_Click(object sender, EventArgs e)
        {
            Close();
        }

        #endregion

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(WebViewForm));
            exitButton = new Button();
            webBrowser = new WebBrowser();
            ((System.ComponentModel.ISupportInitialize)this).BeginInit();
            SuspendLayout();
            // 
            // exitButton
            // 
            exitButton.ForeColor = System.Drawing.Color.White;
            exitButton.Location = new System.Drawing.Point(704, 525);
            exitButton.Name = "exitButton";
            exitButton.Size = new System.Drawing.Size(75, 23);
            exitButton.TabIndex = 2;
            exitButton.Text = "Exit";
            exitButton.UseVisualStyleBackColor = true;
            exitButton.Click += new EventHandler(exitButton_Click);
            // 
            // webBrowser
            // 
            webBrowser.Location = new System.Drawing.Point(6, 13);
            webBrowser.MinimumSize = new System.Drawing.Size(20, 20);
            webBrowser.Name = "webBrowser";
            webBrowser.ScriptErrorsSuppressed = true;
            webBrowser.Size = new System.Drawing.Size(781, 506);
            webBrowser.TabIndex = 3;
            // 
            // WebViewForm
            // 
            AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            AutoScaleMode = AutoScaleMode.Font;
            ClientSize = new System.Drawing.Size(791, 570);
            Controls.Add(webBrowser);
            Controls.Add(exitButton);
            Icon = (System.Drawing.Icon)resources.GetObject("$this.Icon");
            Name = "WebViewForm";
            RootElement.ApplyShapeToControl = true;
            Text = "Trace Voice On Demand - Tell Us!";
            Load += new EventHandler(WebViewForm_Load);
            ((System.ComponentModel.ISupportInitialize)this).EndInit();
            ResumeLayout(false);
        }
    }
}
