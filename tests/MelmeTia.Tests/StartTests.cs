using System.Linq;
using System.Windows.Forms;
using LandaRen.TraceVoice.Lib;
using LandaRen.TraceVoice.Lib.Utilities;
using MelmeTia.Controls;
using Telerik.WinControls.UI;
using Xunit;
using static MelmeTia.Tests.Ui;

namespace MelmeTia.Tests
{
    /// <summary>Issue 12: start, log in, main window.</summary>
    public class StartTests
    {
        private static Login ShowLogin(FormUser user)
        {
            var login = new Login { FormUserObj = user };
            login.Show();
            return login;
        }

        private static void LogIn(Login login, string userID, string passphrase)
        {
            Find<TextBox>(login, "userIDTextBox").Text = userID;
            Find<TextBox>(login, "passphraseTextBox").Text = passphrase;
            Find<Button>(login, "loginButton").PerformClick();
        }

        [Fact]
        public void LoginRefusesAWrongPassphraseAndFillsTheUserFromTheService()
        {
            Sta(() =>
            {
                Settings();
                var user = new FormUser();
                Login login = ShowLogin(user);
                LogIn(login, "jdoe", "not the pass phrase");
                Assert.Equal(Login.INVALID_LOGIN_TEXT, Find<Label>(login, "messageLabel").Text);
                Assert.False(user.IsFullyAuthenticated);

                LogIn(login, "jdoe", "the quick brown fox jumps");
                Assert.True(user.IsFullyAuthenticated);
                Assert.Equal("John Doe", user.CurrentUser.FullName);
                Assert.Equal(1, user.CurrentServer.ServerID);
                Assert.Contains(user.UserAndTeamFlags, row => row.FlagName == "TV-CanDeleteRecordings");
            });
        }

        [Fact]
        public void AnAnonymousProxyReachesTheServiceThroughTheProxyServerSet()
        {
            Settings(ApplicationSettingsEnum.ProxyType, (int)ProxyEnum.CustomAnonymousProxy, ApplicationSettingsEnum.ProxyServerName, "http://127.0.0.1:3128");
            System.Reflection.FieldInfo instance = typeof(Utility).GetField("serviceInstance", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Static);
            instance.SetValue(null, null);
            try
            {
                Assert.Equal(new System.Uri("http://127.0.0.1:3128/"), ((System.Net.WebProxy)Utility.GetWebServiceInstance().Proxy).Address);
            }
            finally
            {
                instance.SetValue(null, null);
            }
        }

        [Fact]
        public void TheUpdaterFileTakesTheHostedUrlWhenNoUrlOfTheUserIsSet()
        {
            Sta(() =>
            {
                Settings(ApplicationSettingsEnum.HostedWebServiceUrl, Url);
                new SettingsManager(SettingsManager.AppSettingsPath).SaveSetting(UserSettingsEnum.LocalWebServiceUrl.ToString(), string.Empty);
                Start("jdoe", "the quick brown fox jumps");
                string line = System.IO.File.ReadAllLines(System.IO.Path.Combine(Utility.AppDirectory.FullName, "tracevoice.dat"))[0];
                Assert.StartsWith("WSURL=" + new System.Uri(Url).GetLeftPart(System.UriPartial.Authority) + "/", line);
            });
        }

        [Fact]
        public void ChangingThePassphraseEnforcesItsLengthAndLogsInWithTheNewOne()
        {
            Sta(() =>
            {
                Settings();
                const string current = "a long enough pass phrase", changed = "another long pass phrase";
                try
                {
                    Login login = ShowLogin(new FormUser());
                    Find<TextBox>(login, "userIDTextBox").Text = "asmith";
                    Call(login, "changePassphraseLink_LinkClicked", null, null);
                    var control = Find<PassphraseControl>(login, "passphraseControl");
                    Find<RadTextBox>(control, "currentPassphraseTextBox").Text = current;
                    Find<RadTextBox>(control, "newPassphraseTextBox").Text = Find<RadTextBox>(control, "confirmNewPassphraseTextBox").Text = "too short";
                    Find<RadButton>(control, "updatePassphraseButton").PerformClick();
                    Assert.Equal("Pass phrase must be between 15 and 50 characters", Find<Label>(control, "messageLabel").Text);

                    Find<RadTextBox>(control, "newPassphraseTextBox").Text = Find<RadTextBox>(control, "confirmNewPassphraseTextBox").Text = changed;
                    using (AnswerDialogs())
                    {
                        Find<RadButton>(control, "updatePassphraseButton").PerformClick();
                    }
                    LogIn(login, "asmith", changed);
                    Assert.True(login.FormUserObj.IsFullyAuthenticated);
                }
                finally
                {
                    Utility.GetWebServiceInstance().ChangePassphrase(Encryption.EncryptString("asmith"), Encryption.EncryptString(changed), Encryption.EncryptString(current));
                }
            });
        }

        [Fact]
        public void ThePassphraseIsRememberedWhereTheFlagsAllowIt()
        {
            Sta(() =>
            {
                Settings(UserSettingsEnum.RememberPassphrase, "True");
                Login login = ShowLogin(new FormUser());
                Find<CheckBox>(login, "rememberPassphraseCheckBox").Checked = true;
                LogIn(login, "jdoe", "the quick brown fox jumps");

                Login next = ShowLogin(new FormUser());
                Assert.Equal("jdoe", Find<TextBox>(next, "userIDTextBox").Text);
                Assert.Equal("the quick brown fox jumps", Find<TextBox>(next, "passphraseTextBox").Text);
            });
        }

        [Fact]
        public void ViewModesAlwaysOnTopAndExitFollowTheMenuAndShortcuts()
        {
            Sta(() =>
            {
                Settings(UserSettingsEnum.AlwaysOnTop, "True");
                TraceVoiceMain main = Start("jdoe", "the quick brown fox jumps");
                Assert.True(main.TopMost);
                Get<RadMenuItem>(main, "radMenuItemViewMini").PerformClick();
                Assert.Equal(140, main.Height);
                Assert.Equal("2", Setting(ApplicationSettingsEnum.ViewMode));

                var args = new object[] { new Message(), Keys.Control | Keys.D2 };
                typeof(TraceVoiceMain).GetMethod("ProcessCmdKey", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Invoke(main, args);
                Assert.Equal(268, main.Width);
                Assert.Equal("1", Setting(ApplicationSettingsEnum.ViewMode));

                Get<RadMenuItem>(main, "radMenuItemExit").PerformClick();
                Assert.False(main.Visible);
            });
        }

        [Fact]
        public void SettingsAboutAndTellUsOpenTheirWindows()
        {
            Sta(() =>
            {
                Settings();
                TraceVoiceMain main = Start("jdoe", "the quick brown fox jumps");
                string opened = string.Empty;
                using (AnswerDialogs(form => { if (form != main) { opened += form.GetType().Name + ";"; form.Close(); } }))
                {
                    Get<RadMenuItem>(main, "radMenuItemSettings").PerformClick();
                    Get<RadMenuItem>(main, "radMenuItemAboutNew").PerformClick();
                    Get<RadMenuItem>(main, "radMenuItemTellUsNew").PerformClick();
                    WaitFor(() => opened.Contains("WebViewForm"));
                }
                Assert.Equal("TraceVoiceSettings;AboutForm;WebViewForm;", opened);
            });
        }
    }
}
