using System;
using System.Drawing;
using System.Windows.Forms;
using LandaRen.Core.Servers;
using LandaRen.Core.Utilities;
using LandaRen.TraceVoice.Lib;
using LandaRen.TraceVoice.Lib.ServiceObjects;
using LandaRen.TraceVoice.Lib.Utilities;
using MelmeTia.Controls;
using Encryption = LandaRen.TraceVoice.Lib.Utilities.Encryption;

namespace MelmeTia
{
    /// <summary>
    /// Log-in window shown before the main window: checks the user ID and pass phrase with the TraceService and
    /// fills FormUserObj from its answer. The pass phrase can be changed here (PassphraseControl), and is
    /// remembered where the user's flags allow it.
    /// </summary>
    public class Login : Form
    {
        public const string INVALID_LOGIN_TEXT = "Invalid user ID or pass phrase.";
        public const string INACTIVE_USER_TEXT = "Your account is not active. Please contact support.";
        public const string CHANGE_PASSPHRASE_TEXT = "Please change your pass phrase to continue.";

        public event EventHandler<LoginResponseEventArgs> LoginResponseReceived;

        private Label titleLabel;
        private Label userIDLabel;
        private TextBox userIDTextBox;
        private Label passphraseLabel;
        private TextBox passphraseTextBox;
        private CheckBox rememberPassphraseCheckBox;
        private Button loginButton;
        private Button exitButton;
        private LinkLabel changePassphraseLink;
        private Label messageLabel;
        private PassphraseControl passphraseControl;

        public Login()
        {
            InitializeComponent();
            LoginResponseReceived += new EventHandler<LoginResponseEventArgs>(Login_LoginResponseReceived);
        }

        public FormUser FormUserObj { get; set; }

        private void Login_Load(object sender, EventArgs e)
        {
            Utility.AddToDiagnosticsLog("Inside Login_Load");
            if (FormUserObj == null)
            {
                FormUserObj = new FormUser();
            }
            SettingsManager settings = new SettingsManager(SettingsManager.AppSettingsPath);
            userIDTextBox.Text = settings.GetSetting(UserSettingsEnum.LastUserName.ToString(), string.Empty);

            // The RememberPassphrase setting follows the user's and team's TV-RememberPassphrase flag of the last log-in.
            rememberPassphraseCheckBox.Visible = settings.GetSetting(UserSettingsEnum.RememberPassphrase.ToString(), "False").ToBool();
            string savedPassphrase = settings.GetSetting(UserSettingsEnum.Passphrase.ToString(), string.Empty);
            if (rememberPassphraseCheckBox.Visible && !string.IsNullOrEmpty(savedPassphrase))
            {
                passphraseTextBox.Text = Encryption.DecryptString(savedPassphrase);
                rememberPassphraseCheckBox.Checked = true;
            }
            ActiveControl = string.IsNullOrEmpty(userIDTextBox.Text) ? (Control)userIDTextBox : passphraseTextBox;
        }

        private void loginButton_Click(object sender, EventArgs e)
        {
            messageLabel.Text = string.Empty;
            if (string.IsNullOrEmpty(userIDTextBox.Text.Trim()) || string.IsNullOrEmpty(passphraseTextBox.Text))
            {
                messageLabel.Text = "Please enter your user ID and pass phrase.";
                return;
            }

            try
            {
                Cursor = Cursors.WaitCursor;
                byte[] encryptedResponse = Utility.GetWebServiceInstance().Login(Encryption.EncryptString(userIDTextBox.Text.Trim()), Encryption.EncryptString(passphraseTextBox.Text));
                LoginResponse loginResponse = (LoginResponse)Encryption.DeserializeObject(Encryption.Decrypt(encryptedResponse));
                LoginResponseReceived(this, new LoginResponseEventArgs(loginResponse));
            }
            catch (Exception ex)
            {
                Utility.AddToDiagnosticsLog("ERROR Inside Login loginButton_Click:" + ex.ToString());
                messageLabel.Text = "Unable to connect to server. Please try again in a few minutes.";
            }
            finally
            {
                Cursor = Cursors.Default;
            }
        }

        private void Login_LoginResponseReceived(object sender, LoginResponseEventArgs e)
        {
            LoginResponse loginResponse = e.CurrentLoginResponse;
            if (loginResponse == null || !loginResponse.IsValidUser || !loginResponse.IsAuthenticated)
            {
                Utility.AddToDiagnosticsLog("Inside Login refused user [" + userIDTextBox.Text + "]");
                messageLabel.Text = INVALID_LOGIN_TEXT;
                passphraseTextBox.Text = string.Empty;
                return;
            }
            if (!loginResponse.IsActiveUser)
            {
                messageLabel.Text = INACTIVE_USER_TEXT;
                return;
            }

            string[] names = (loginResponse.UserFullName ?? string.Empty).Split(new char[] { ' ' }, 2);
            FormUserObj.CurrentUser = new User
            {
                UserID = loginResponse.UserID,
                FullName = loginResponse.UserFullName,
                FirstName = names[0],
                LastName = names.Length > 1 ? names[1] : string.Empty,
                HomeTeam = loginResponse.UserHomeTeam
            };
            FormUserObj.FTPServerIPAddress = loginResponse.FTPServerIPAddress;
            FormUserObj.FTPUserName = loginResponse.FTPUserName;
            FormUserObj.FTPPassword = loginResponse.FTPPassword;
            FormUserObj.FTPPort = loginResponse.FTPPort;
            FormUserObj.RestUploadEnabled = loginResponse.RestUploadEnabled;
            FormUserObj.RestServiceUrl = loginResponse.RestServiceUrl;
            FormUserObj.UserAndTeamFlags = loginResponse.UserAndTeamFlags;
            FormUserObj.CurrentServer = (Server)Encryption.DeserializeObject(Encryption.Decrypt(Utility.GetWebServiceInstance().GetServerInfo(Encryption.EncryptString(loginResponse.UserID))));

            SettingsManager settings = new SettingsManager(SettingsManager.AppSettingsPath);
            settings.SaveSetting(UserSettingsEnum.LastUserName.ToString(), loginResponse.UserID);
            settings.SaveSetting(UserSettingsEnum.ServerID.ToString(), FormUserObj.CurrentServer.ServerID);
            bool rememberAllowed = loginResponse.UserAndTeamFlags != null && loginResponse.UserAndTeamFlags.Select("FlagName = 'TV-RememberPassphrase' AND Value_1 = 'True'").Length > 0;
            if (rememberAllowed && rememberPassphraseCheckBox.Visible && rememberPassphraseCheckBox.Checked)
            {
                settings.SaveSetting(UserSettingsEnum.Passphrase.ToString(), Encryption.EncryptString(passphraseTextBox.Text));
            }
            else
            {
                settings.SaveSetting(UserSettingsEnum.Passphrase.ToString(), string.Empty);
            }

            if (loginResponse.UserMustChangePassword)
            {
                messageLabel.Text = CHANGE_PASSPHRASE_TEXT;
                ShowPassphraseControl(loginResponse.UserID);
                return;
            }

            Utility.AddToDiagnosticsLog("Inside Login user authenticated [" + loginResponse.UserID + "]");
            FormUserObj.IsFullyAuthenticated = true;
            DialogResult = DialogResult.OK;
            Close();
        }

        private void ShowPassphraseControl(string userID)
        {
            passphraseControl.UserID = userID;
            passphraseControl.Visible = true;
            passphraseControl.BringToFront();
        }

        private void changePassphraseLink_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            if (string.IsNullOrEmpty(userIDTextBox.Text.Trim()))
            {
                messageLabel.Text = "Please enter your user ID first.";
                return;
            }
            ShowPassphraseControl(userIDTextBox.Text.Trim());
        }

        private void passphraseControl_PassphraseUpdated(object sender, EventArgs e)
        {
            passphraseControl.Visible = false;
            passphraseTextBox.Text = string.Empty;
            if (FormUserObj.CurrentUser != null)
            {
                // A forced change completes the log-in.
                FormUserObj.IsFullyAuthenticated = true;
                DialogResult = DialogResult.OK;
                Close();
                return;
            }
            messageLabel.Text = "Please log in with your new pass phrase.";
        }

        private void exitButton_Click(object sender, EventArgs e)
        {
            Close();
        }

        private void Login_FormClosing(object sender, FormClosingEventArgs e)
        {
            if (!FormUserObj.IsFullyAuthenticated)
            {
                FormUserObj.IsExiting = true;
            }
        }

        private void InitializeComponent()
        {
            titleLabel = new Label();
            userIDLabel = new Label();
            userIDTextBox = new TextBox();
            passphraseLabel = new Label();
            passphraseTextBox = new TextBox();
            rememberPassphraseCheckBox = new CheckBox();
            loginButton = new Button();
            exitButton = new Button();
            changePassphraseLink = new LinkLabel();
            messageLabel = new Label();
            passphraseControl = new PassphraseControl();
            SuspendLayout();
            // 
            // titleLabel
            // 
            titleLabel.Font = new Font("Microsoft Sans Serif", 10F, FontStyle.Bold);
            titleLabel.ForeColor = Utility.TraceBlue;
            titleLabel.Location = new Point(8, 8);
            titleLabel.Name = "titleLabel";
            titleLabel.Size = new Size(290, 20);
            titleLabel.Text = Utility.APPLICATION_NAME;
            // 
            // userIDLabel
            // 
            userIDLabel.Location = new Point(8, 40);
            userIDLabel.Name = "userIDLabel";
            userIDLabel.Size = new Size(75, 20);
            userIDLabel.Text = "User ID";
            // 
            // userIDTextBox
            // 
            userIDTextBox.Location = new Point(88, 38);
            userIDTextBox.Name = "userIDTextBox";
            userIDTextBox.Size = new Size(200, 20);
            userIDTextBox.TabIndex = 0;
            // 
            // passphraseLabel
            // 
            passphraseLabel.Location = new Point(8, 68);
            passphraseLabel.Name = "passphraseLabel";
            passphraseLabel.Size = new Size(75, 20);
            passphraseLabel.Text = "Pass phrase";
            // 
            // passphraseTextBox
            // 
            passphraseTextBox.Location = new Point(88, 66);
            passphraseTextBox.Name = "passphraseTextBox";
            passphraseTextBox.Size = new Size(200, 20);
            passphraseTextBox.TabIndex = 1;
            passphraseTextBox.UseSystemPasswordChar = true;
            // 
            // rememberPassphraseCheckBox
            // 
            rememberPassphraseCheckBox.Location = new Point(88, 92);
            rememberPassphraseCheckBox.Name = "rememberPassphraseCheckBox";
            rememberPassphraseCheckBox.Size = new Size(200, 20);
            rememberPassphraseCheckBox.TabIndex = 2;
            rememberPassphraseCheckBox.Text = "Remember my pass phrase";
            rememberPassphraseCheckBox.Visible = false;
            // 
            // loginButton
            // 
            loginButton.BackColor = Utility.TraceBlue;
            loginButton.ForeColor = Color.White;
            loginButton.Location = new Point(132, 118);
            loginButton.Name = "loginButton";
            loginButton.Size = new Size(75, 23);
            loginButton.TabIndex = 3;
            loginButton.Text = "Log In";
            loginButton.Click += new EventHandler(loginButton_Click);
            // 
            // exitButton
            // 
            exitButton.Location = new Point(213, 118);
            exitButton.Name = "exitButton";
            exitButton.Size = new Size(75, 23);
            exitButton.TabIndex = 4;
            exitButton.Text = "Exit";
            exitButton.Click += new EventHandler(exitButton_Click);
            // 
            // changePassphraseLink
            // 
            changePassphraseLink.LinkColor = Utility.TraceBlue;
            changePassphraseLink.Location = new Point(8, 122);
            changePassphraseLink.Name = "changePassphraseLink";
            changePassphraseLink.Size = new Size(118, 18);
            changePassphraseLink.TabIndex = 5;
            changePassphraseLink.Text = "Change pass phrase";
            changePassphraseLink.LinkClicked += new LinkLabelLinkClickedEventHandler(changePassphraseLink_LinkClicked);
            // 
            // messageLabel
            // 
            messageLabel.ForeColor = Color.Red;
            messageLabel.Location = new Point(8, 148);
            messageLabel.Name = "messageLabel";
            messageLabel.Size = new Size(290, 30);
            // 
            // passphraseControl
            // 
            passphraseControl.Location = new Point(4, 180);
            passphraseControl.Name = "passphraseControl";
            passphraseControl.Visible = false;
            passphraseControl.PassphraseUpdated += new EventHandler(passphraseControl_PassphraseUpdated);
            // 
            // Login
            // 
            AcceptButton = loginButton;
            BackColor = Utility.TraceYellow4;
            ClientSize = new Size(306, 336);
            Controls.Add(titleLabel);
            Controls.Add(userIDLabel);
            Controls.Add(userIDTextBox);
            Controls.Add(passphraseLabel);
            Controls.Add(passphraseTextBox);
            Controls.Add(rememberPassphraseCheckBox);
            Controls.Add(loginButton);
            Controls.Add(exitButton);
            Controls.Add(changePassphraseLink);
            Controls.Add(messageLabel);
            Controls.Add(passphraseControl);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "Login";
            StartPosition = FormStartPosition.CenterScreen;
            Text = Utility.APPLICATION_NAME + " - Log In";
            Load += new EventHandler(Login_Load);
            FormClosing += new FormClosingEventHandler(Login_FormClosing);
            ResumeLayout(false);
            PerformLayout();
        }
    }
}
