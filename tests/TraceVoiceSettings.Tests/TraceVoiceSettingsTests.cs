using System;
using System.IO;
using System.Windows.Forms;
using LandaRen.TraceVoice.Lib;
using Xunit;
using Encryption = LandaRen.TraceVoice.Lib.Utilities.Encryption;

namespace TraceVoiceSettings.Tests
{
    /// <summary>
    /// Drives the settings window on the voice client's own settings file (run under Xvfb); the file's
    /// content is put back after each test.
    /// </summary>
    public class TraceVoiceSettingsTests : IDisposable
    {
        private readonly string settingsPath = SettingsManager.AppSettingsPath;
        private readonly byte[] savedSettings;

        public TraceVoiceSettingsTests()
        {
            savedSettings = File.ReadAllBytes(settingsPath);
        }

        public void Dispose()
        {
            File.WriteAllBytes(settingsPath, savedSettings);
        }

        private static T Find<T>(Form form, string name) where T : Control
        {
            return (T)form.Controls.Find(name, true)[0];
        }

        [Fact]
        public void Ok_SavesWhatTheVoiceClientReads()
        {
            using (var form = new TraceVoiceSettings())
            {
                form.Show();
                Find<TextBox>(form, "webServiceUrlTextBox").Text = "http://127.0.0.1:8080/TraceService.asmx";
                Find<ComboBox>(form, "proxyTypeComboBox").SelectedIndex = 1;
                Find<TextBox>(form, "proxyServerTextBox").Text = "http://127.0.0.1:3128";
                Find<TextBox>(form, "proxyUserNameTextBox").Text = "proxyuser";
                Find<TextBox>(form, "proxyPasswordTextBox").Text = "s3cret";
                Find<TextBox>(form, "recordingReminderTextBox").Text = "90";
                Find<TextBox>(form, "autoRecordDelayTextBox").Text = "7";
                Find<Button>(form, "okButton").PerformClick();
                Assert.Equal(DialogResult.OK, form.DialogResult);
            }

            // Read as Utility.GetWebServiceInstance and RecordingControl read them.
            var settings = new SettingsManager(SettingsManager.AppSettingsPath);
            Assert.Equal("http://127.0.0.1:8080/TraceService.asmx", settings.GetSetting(UserSettingsEnum.LocalWebServiceUrl.ToString(), string.Empty));
            Assert.Equal(ProxyEnum.Custom, (ProxyEnum)settings.GetSetting(ApplicationSettingsEnum.ProxyType.ToString(), (int)ProxyEnum.Default));
            Assert.Equal("http://127.0.0.1:3128", settings.GetSetting(ApplicationSettingsEnum.ProxyServerName.ToString(), string.Empty));
            string storedPassword = settings.GetSetting(ApplicationSettingsEnum.ProxyPassword.ToString(), string.Empty);
            Assert.NotEqual("s3cret", storedPassword);
            Assert.Equal("s3cret", Encryption.DecryptString(storedPassword));
            Assert.Equal("proxyuser", Encryption.DecryptString(settings.GetSetting(ApplicationSettingsEnum.ProxyUserName.ToString(), string.Empty)));
            Assert.Equal(90, settings.GetSetting(UserSettingsEnum.RecordingReminderSeconds.ToString(), 60));
            Assert.Equal(7, settings.GetSetting(UserSettingsEnum.AutoRecordSecondsToStart.ToString(), 15));
        }

        [Fact]
        public void Cancel_LeavesTheSettingsFileAsItWas()
        {
            byte[] before = File.ReadAllBytes(settingsPath);
            using (var form = new TraceVoiceSettings())
            {
                form.Show();
                Find<TextBox>(form, "webServiceUrlTextBox").Text = "http://127.0.0.1:9/changed.asmx";
                Find<TextBox>(form, "recordingReminderTextBox").Text = "5";
                Find<Button>(form, "cancelButton").PerformClick();

                // Shown as Program.Main shows it (not modal), where DialogResult alone closes nothing.
                Assert.True(form.IsDisposed);
            }

            Assert.Equal(before, File.ReadAllBytes(settingsPath));
        }

        [Fact]
        public void Ok_RefusesTextInANumberField()
        {
            byte[] before = File.ReadAllBytes(settingsPath);
            using (var form = new TraceVoiceSettings())
            {
                form.Show();
                Find<TextBox>(form, "webServiceUrlTextBox").Text = "http://127.0.0.1:9/changed.asmx";
                Find<TextBox>(form, "autoRecordDelayTextBox").Text = "ten";
                Find<Button>(form, "okButton").PerformClick();

                Assert.True(form.Visible);
                Assert.NotEqual(DialogResult.OK, form.DialogResult);
            }

            Assert.Equal(before, File.ReadAllBytes(settingsPath));
        }
    }
}
