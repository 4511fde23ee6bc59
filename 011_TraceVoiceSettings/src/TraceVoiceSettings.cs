using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;
using LandaRen.Core.Utilities;
using LandaRen.TraceVoice.Lib;
using Encryption = LandaRen.TraceVoice.Lib.Utilities.Encryption;

namespace TraceVoiceSettings
{
    /// <summary>
    /// Settings window of the voice client: edits the settings file that SettingsManager.AppSettingsPath
    /// names, under the names the voice client reads. OK saves every field; Cancel saves nothing.
    /// </summary>
    public class TraceVoiceSettings : Form
    {
        private readonly SettingsManager settings = new SettingsManager(SettingsManager.AppSettingsPath);
        private readonly TableLayoutPanel table = new TableLayoutPanel();
        private readonly ErrorProvider errorProvider = new ErrorProvider();
        private readonly List<TextBox> numberFields = new List<TextBox>();

        private TextBox webServiceUrlTextBox, proxyServerTextBox, proxyUserNameTextBox, proxyPasswordTextBox;
        private TextBox ftpServerTextBox, ftpUserNameTextBox, ftpPasswordTextBox, ftpPortTextBox;
        private TextBox recordingSourceTextBox, audioOutputTextBox, disclaimerVolumeTextBox;
        private TextBox silenceThresholdTextBox, silenceTimeoutTextBox, recordingReminderTextBox, autoRecordDelayTextBox;
        private TextBox appendModeTextBox, etfPathTextBox, waveFileDirectoryTextBox;
        private ComboBox proxyTypeComboBox, disclaimerFileComboBox;
        private CheckBox playDisclaimerCheckBox, alwaysOnTopCheckBox;
        private Button okButton, cancelButton;

        // The proxy types the web-service reader handles, in the order shown.
        private static readonly ProxyEnum[] proxyTypes = { ProxyEnum.Default, ProxyEnum.Custom, ProxyEnum.CustomAnonymousProxy };

        public TraceVoiceSettings()
        {
            Text = "Trace Voice Settings";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            StartPosition = FormStartPosition.CenterScreen;
            AutoSize = true;
            AutoSizeMode = AutoSizeMode.GrowAndShrink;

            table.ColumnCount = 2;
            table.AutoSize = true;
            table.Dock = DockStyle.Fill;
            table.Padding = new Padding(8);

            string url = Get(UserSettingsEnum.LocalWebServiceUrl.ToString(), string.Empty);
            webServiceUrlTextBox = AddTextBox("webServiceUrlTextBox", "Web service URL",
                url.Length > 0 ? url : Get(ApplicationSettingsEnum.HostedWebServiceUrl.ToString(), string.Empty));

            proxyTypeComboBox = new ComboBox { Name = "proxyTypeComboBox", DropDownStyle = ComboBoxStyle.DropDownList, Width = 300 };
            proxyTypeComboBox.Items.AddRange(new object[] { "Default proxy", "Custom proxy with user name and password", "Custom anonymous proxy" });
            int proxyIndex = Array.IndexOf(proxyTypes, (ProxyEnum)settings.GetSetting(ApplicationSettingsEnum.ProxyType.ToString(), (int)ProxyEnum.Default));
            proxyTypeComboBox.SelectedIndex = proxyIndex < 0 ? 0 : proxyIndex;
            AddRow("Proxy type", proxyTypeComboBox);
            proxyServerTextBox = AddTextBox("proxyServerTextBox", "Proxy server", Get(ApplicationSettingsEnum.ProxyServerName.ToString(), string.Empty));
            proxyUserNameTextBox = AddTextBox("proxyUserNameTextBox", "Proxy user name", Encryption.DecryptString(Get(ApplicationSettingsEnum.ProxyUserName.ToString(), string.Empty)));
            proxyPasswordTextBox = AddTextBox("proxyPasswordTextBox", "Proxy password", Encryption.DecryptString(Get(ApplicationSettingsEnum.ProxyPassword.ToString(), string.Empty)));
            proxyPasswordTextBox.UseSystemPasswordChar = true;

            ftpServerTextBox = AddTextBox("ftpServerTextBox", "FTP server (override)", Get(ApplicationSettingsEnum.FTPIPAddressOverride.ToString(), string.Empty));
            ftpUserNameTextBox = AddTextBox("ftpUserNameTextBox", "FTP user name (override)", Encryption.DecryptString(Get(ApplicationSettingsEnum.FTPUsernameOverride.ToString(), string.Empty)));
            ftpPasswordTextBox = AddTextBox("ftpPasswordTextBox", "FTP password (override)", Encryption.DecryptString(Get(ApplicationSettingsEnum.FTPPasswordOverride.ToString(), string.Empty)));
            ftpPasswordTextBox.UseSystemPasswordChar = true;
            ftpPortTextBox = AddNumber("ftpPortTextBox", "FTP port (override, 0 = none)", ApplicationSettingsEnum.FTPPortOverride.ToString(), 0);

            recordingSourceTextBox = AddTextBox("recordingSourceTextBox", "Recording source", Get(UserSettingsEnum.RecordingSource.ToString(), string.Empty));
            audioOutputTextBox = AddTextBox("audioOutputTextBox", "Audio output", Get(UserSettingsEnum.AudioOutputSource.ToString(), string.Empty));

            disclaimerFileComboBox = new ComboBox { Name = "disclaimerFileComboBox", Width = 300 };
            foreach (FileInfo file in SettingsManager.DisclaimerDirectory.GetFiles("*.wav"))
            {
                disclaimerFileComboBox.Items.Add(file.Name);
            }
            disclaimerFileComboBox.Text = Get(UserSettingsEnum.SelectedDisclaimerFile.ToString(), string.Empty);
            AddRow("Disclaimer file", disclaimerFileComboBox);
            disclaimerVolumeTextBox = AddNumber("disclaimerVolumeTextBox", "Disclaimer volume", UserSettingsEnum.DisclaimerVolume.ToString(), 100);
            playDisclaimerCheckBox = AddCheckBox("playDisclaimerCheckBox", "Play disclaimer automatically", UserSettingsEnum.PlayDisclaimerAutomatically.ToString());

            silenceThresholdTextBox = AddNumber("silenceThresholdTextBox", "Silence threshold", UserSettingsEnum.SilenceThresholdLevel.ToString(), 0);
            silenceTimeoutTextBox = AddNumber("silenceTimeoutTextBox", "Silence timeout (seconds)", UserSettingsEnum.SilenceTimeoutSeconds.ToString(), 0);
            recordingReminderTextBox = AddNumber("recordingReminderTextBox", "Recording reminder (seconds)", UserSettingsEnum.RecordingReminderSeconds.ToString(), 60);
            autoRecordDelayTextBox = AddNumber("autoRecordDelayTextBox", "Auto-record delay (seconds)", UserSettingsEnum.AutoRecordSecondsToStart.ToString(), 15);

            alwaysOnTopCheckBox = AddCheckBox("alwaysOnTopCheckBox", "Always on top", UserSettingsEnum.AlwaysOnTop.ToString());
            appendModeTextBox = AddNumber("appendModeTextBox", "Append/export mode (0, 1 or 2)", UserSettingsEnum.AppendMode.ToString(), 0);
            etfPathTextBox = AddTextBox("etfPathTextBox", "ETF path", Get(ApplicationSettingsEnum.EtfPath.ToString(), string.Empty));
            waveFileDirectoryTextBox = AddTextBox("waveFileDirectoryTextBox", "Wave file folder", Get(UserSettingsEnum.WaveFileDirectory.ToString(), string.Empty));

            okButton = new Button { Name = "okButton", Text = "OK" };
            okButton.Click += okButton_Click;
            cancelButton = new Button { Name = "cancelButton", Text = "Cancel", DialogResult = DialogResult.Cancel };
            var buttons = new FlowLayoutPanel { AutoSize = true, FlowDirection = FlowDirection.RightToLeft, Dock = DockStyle.Fill };
            buttons.Controls.Add(cancelButton);
            buttons.Controls.Add(okButton);
            table.Controls.Add(buttons, 1, table.RowCount++);

            AcceptButton = okButton;
            CancelButton = cancelButton;
            Controls.Add(table);
        }

        private void okButton_Click(object sender, EventArgs e)
        {
            // A number field holding text is refused before anything is saved: the readers convert
            // these values with Convert.ToInt32 and would fail on it.
            foreach (TextBox numberField in numberFields)
            {
                int number;
                if (!int.TryParse(numberField.Text.Trim(), out number))
                {
                    errorProvider.SetError(numberField, "Enter a whole number.");
                    Program.AddToDiagnosticsLog("Trace Voice Settings: refused '" + numberField.Text + "' in " + numberField.Name);
                    numberField.Focus();
                    return;
                }
                errorProvider.SetError(numberField, string.Empty);
            }

            try
            {
                settings.SaveSetting(UserSettingsEnum.LocalWebServiceUrl.ToString(), webServiceUrlTextBox.Text.Trim());
                settings.SaveSetting(ApplicationSettingsEnum.ProxyType.ToString(), (int)proxyTypes[proxyTypeComboBox.SelectedIndex]);
                settings.SaveSetting(ApplicationSettingsEnum.ProxyServerName.ToString(), proxyServerTextBox.Text.Trim());
                settings.SaveSetting(ApplicationSettingsEnum.ProxyUserName.ToString(), Encryption.EncryptString(proxyUserNameTextBox.Text));
                settings.SaveSetting(ApplicationSettingsEnum.ProxyPassword.ToString(), Encryption.EncryptString(proxyPasswordTextBox.Text));
                settings.SaveSetting(ApplicationSettingsEnum.FTPIPAddressOverride.ToString(), ftpServerTextBox.Text.Trim());
                settings.SaveSetting(ApplicationSettingsEnum.FTPUsernameOverride.ToString(), Encryption.EncryptString(ftpUserNameTextBox.Text));
                settings.SaveSetting(ApplicationSettingsEnum.FTPPasswordOverride.ToString(), Encryption.EncryptString(ftpPasswordTextBox.Text));
                settings.SaveSetting(ApplicationSettingsEnum.FTPPortOverride.ToString(), ftpPortTextBox.Text.Trim());
                settings.SaveSetting(UserSettingsEnum.RecordingSource.ToString(), recordingSourceTextBox.Text.Trim());
                settings.SaveSetting(UserSettingsEnum.AudioOutputSource.ToString(), audioOutputTextBox.Text.Trim());
                settings.SaveSetting(UserSettingsEnum.SelectedDisclaimerFile.ToString(), disclaimerFileComboBox.Text.Trim());
                settings.SaveSetting(UserSettingsEnum.DisclaimerVolume.ToString(), disclaimerVolumeTextBox.Text.Trim());
                settings.SaveSetting(UserSettingsEnum.PlayDisclaimerAutomatically.ToString(), playDisclaimerCheckBox.Checked.ToString());
                settings.SaveSetting(UserSettingsEnum.SilenceThresholdLevel.ToString(), silenceThresholdTextBox.Text.Trim());
                settings.SaveSetting(UserSettingsEnum.SilenceTimeoutSeconds.ToString(), silenceTimeoutTextBox.Text.Trim());
                settings.SaveSetting(UserSettingsEnum.RecordingReminderSeconds.ToString(), recordingReminderTextBox.Text.Trim());
                settings.SaveSetting(UserSettingsEnum.AutoRecordSecondsToStart.ToString(), autoRecordDelayTextBox.Text.Trim());
                settings.SaveSetting(UserSettingsEnum.AlwaysOnTop.ToString(), alwaysOnTopCheckBox.Checked.ToString());
                settings.SaveSetting(UserSettingsEnum.AppendMode.ToString(), appendModeTextBox.Text.Trim());
                settings.SaveSetting(ApplicationSettingsEnum.EtfPath.ToString(), etfPathTextBox.Text.Trim());
                settings.SaveSetting(UserSettingsEnum.WaveFileDirectory.ToString(), waveFileDirectoryTextBox.Text.Trim());
            }
            catch (Exception ex)
            {
                Program.AddToDiagnosticsLog("Trace Voice Settings: saving failed: " + ex);
                MessageBox.Show("The settings could not be saved: " + ex.Message);
                return;
            }

            DialogResult = DialogResult.OK;
            Close();
        }

        private string Get(string settingName, string defaultValue)
        {
            return settings.GetSetting(settingName, defaultValue);
        }

        private void AddRow(string caption, Control control)
        {
            table.Controls.Add(new Label { Text = caption, AutoSize = true, Anchor = AnchorStyles.Left }, 0, table.RowCount);
            table.Controls.Add(control, 1, table.RowCount++);
        }

        private TextBox AddTextBox(string name, string caption, string value)
        {
            var textBox = new TextBox { Name = name, Text = value, Width = 300 };
            AddRow(caption, textBox);
            return textBox;
        }

        private TextBox AddNumber(string name, string caption, string settingName, int defaultValue)
        {
            TextBox textBox = AddTextBox(name, caption, Get(settingName, defaultValue.ToString()));
            numberFields.Add(textBox);
            return textBox;
        }

        private CheckBox AddCheckBox(string name, string caption, string settingName)
        {
            var checkBox = new CheckBox { Name = name, Text = caption, AutoSize = true };
            checkBox.Checked = Get(settingName, "False").ToBool();
            table.Controls.Add(checkBox, 1, table.RowCount++);
            return checkBox;
        }
    }
}
