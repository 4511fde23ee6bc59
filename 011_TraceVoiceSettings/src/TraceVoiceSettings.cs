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
        private readonly ErrorProvider errorProvider = new ErrorProvider();
        private readonly List<TextBox> numberFields = new List<TextBox>();

        private System.Windows.Forms.Label webServiceUrlLabel;
        private System.Windows.Forms.TextBox webServiceUrlTextBox;
        private System.Windows.Forms.Label proxyTypeLabel;
        private System.Windows.Forms.ComboBox proxyTypeComboBox;
        private System.Windows.Forms.Label proxyServerLabel;
        private System.Windows.Forms.TextBox proxyServerTextBox;
        private System.Windows.Forms.Label proxyUserNameLabel;
        private System.Windows.Forms.TextBox proxyUserNameTextBox;
        private System.Windows.Forms.Label proxyPasswordLabel;
        private System.Windows.Forms.TextBox proxyPasswordTextBox;
        private System.Windows.Forms.Label ftpServerLabel;
        private System.Windows.Forms.TextBox ftpServerTextBox;
        private System.Windows.Forms.Label ftpUserNameLabel;
        private System.Windows.Forms.TextBox ftpUserNameTextBox;
        private System.Windows.Forms.Label ftpPasswordLabel;
        private System.Windows.Forms.TextBox ftpPasswordTextBox;
        private System.Windows.Forms.Label ftpPortLabel;
        private System.Windows.Forms.TextBox ftpPortTextBox;
        private System.Windows.Forms.Label recordingSourceLabel;
        private System.Windows.Forms.TextBox recordingSourceTextBox;
        private System.Windows.Forms.Label audioOutputLabel;
        private System.Windows.Forms.TextBox audioOutputTextBox;
        private System.Windows.Forms.Label disclaimerFileLabel;
        private System.Windows.Forms.ComboBox disclaimerFileComboBox;
        private System.Windows.Forms.Label disclaimerVolumeLabel;
        private System.Windows.Forms.TextBox disclaimerVolumeTextBox;
        private System.Windows.Forms.CheckBox playDisclaimerCheckBox;
        private System.Windows.Forms.Label silenceThresholdLabel;
        private System.Windows.Forms.TextBox silenceThresholdTextBox;
        private System.Windows.Forms.Label silenceTimeoutLabel;
        private System.Windows.Forms.TextBox silenceTimeoutTextBox;
        private System.Windows.Forms.Label recordingReminderLabel;
        private System.Windows.Forms.TextBox recordingReminderTextBox;
        private System.Windows.Forms.Label autoRecordDelayLabel;
        private System.Windows.Forms.TextBox autoRecordDelayTextBox;
        private System.Windows.Forms.CheckBox alwaysOnTopCheckBox;
        private System.Windows.Forms.Label appendModeLabel;
        private System.Windows.Forms.TextBox appendModeTextBox;
        private System.Windows.Forms.Label etfPathLabel;
        private System.Windows.Forms.TextBox etfPathTextBox;
        private System.Windows.Forms.Label waveFileDirectoryLabel;
        private System.Windows.Forms.TextBox waveFileDirectoryTextBox;
        private System.Windows.Forms.Button okButton;
        private System.Windows.Forms.Button cancelButton;

        // The proxy types the web-service reader handles, in the order shown.
        private static readonly ProxyEnum[] proxyTypes = { ProxyEnum.Default, ProxyEnum.Custom, ProxyEnum.CustomAnonymousProxy };

        public TraceVoiceSettings()
        {
            InitializeComponent();

            string url = Get(UserSettingsEnum.LocalWebServiceUrl.ToString(), string.Empty);
            webServiceUrlTextBox.Text = url.Length > 0 ? url : Get(ApplicationSettingsEnum.HostedWebServiceUrl.ToString(), string.Empty);
            int proxyIndex = Array.IndexOf(proxyTypes, (ProxyEnum)settings.GetSetting(ApplicationSettingsEnum.ProxyType.ToString(), (int)ProxyEnum.Default));
            proxyTypeComboBox.SelectedIndex = proxyIndex < 0 ? 0 : proxyIndex;
            proxyServerTextBox.Text = Get(ApplicationSettingsEnum.ProxyServerName.ToString(), string.Empty);
            proxyUserNameTextBox.Text = Encryption.DecryptString(Get(ApplicationSettingsEnum.ProxyUserName.ToString(), string.Empty));
            proxyPasswordTextBox.Text = Encryption.DecryptString(Get(ApplicationSettingsEnum.ProxyPassword.ToString(), string.Empty));

            ftpServerTextBox.Text = Get(ApplicationSettingsEnum.FTPIPAddressOverride.ToString(), string.Empty);
            ftpUserNameTextBox.Text = Encryption.DecryptString(Get(ApplicationSettingsEnum.FTPUsernameOverride.ToString(), string.Empty));
            ftpPasswordTextBox.Text = Encryption.DecryptString(Get(ApplicationSettingsEnum.FTPPasswordOverride.ToString(), string.Empty));
            ftpPortTextBox.Text = Get(ApplicationSettingsEnum.FTPPortOverride.ToString(), "0");

            recordingSourceTextBox.Text = Get(UserSettingsEnum.RecordingSource.ToString(), string.Empty);
            audioOutputTextBox.Text = Get(UserSettingsEnum.AudioOutputSource.ToString(), string.Empty);

            foreach (FileInfo file in SettingsManager.DisclaimerDirectory.GetFiles("*.wav"))
            {
                disclaimerFileComboBox.Items.Add(file.Name);
            }
            disclaimerFileComboBox.Text = Get(UserSettingsEnum.SelectedDisclaimerFile.ToString(), string.Empty);
            disclaimerVolumeTextBox.Text = Get(UserSettingsEnum.DisclaimerVolume.ToString(), "100");
            playDisclaimerCheckBox.Checked = Get(UserSettingsEnum.PlayDisclaimerAutomatically.ToString(), "False").ToBool();

            silenceThresholdTextBox.Text = Get(UserSettingsEnum.SilenceThresholdLevel.ToString(), "0");
            silenceTimeoutTextBox.Text = Get(UserSettingsEnum.SilenceTimeoutSeconds.ToString(), "0");
            recordingReminderTextBox.Text = Get(UserSettingsEnum.RecordingReminderSeconds.ToString(), "60");
            autoRecordDelayTextBox.Text = Get(UserSettingsEnum.AutoRecordSecondsToStart.ToString(), "15");

            alwaysOnTopCheckBox.Checked = Get(UserSettingsEnum.AlwaysOnTop.ToString(), "False").ToBool();
            appendModeTextBox.Text = Get(UserSettingsEnum.AppendMode.ToString(), "0");
            etfPathTextBox.Text = Get(ApplicationSettingsEnum.EtfPath.ToString(), string.Empty);
            waveFileDirectoryTextBox.Text = Get(UserSettingsEnum.WaveFileDirectory.ToString(), string.Empty);

            numberFields.AddRange(new[] { ftpPortTextBox, disclaimerVolumeTextBox, silenceThresholdTextBox, silenceTimeoutTextBox,
                recordingReminderTextBox, autoRecordDelayTextBox, appendModeTextBox });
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

        private void cancelButton_Click(object sender, EventArgs e)
        {
            Close();
        }

        private string Get(string settingName, string defaultValue)
        {
            return settings.GetSetting(settingName, defaultValue);
        }

        private void InitializeComponent()
        {
            this.webServiceUrlLabel = new System.Windows.Forms.Label();
            this.webServiceUrlTextBox = new System.Windows.Forms.TextBox();
            this.proxyTypeLabel = new System.Windows.Forms.Label();
            this.proxyTypeComboBox = new System.Windows.Forms.ComboBox();
            this.proxyServerLabel = new System.Windows.Forms.Label();
            this.proxyServerTextBox = new System.Windows.Forms.TextBox();
            this.proxyUserNameLabel = new System.Windows.Forms.Label();
            this.proxyUserNameTextBox = new System.Windows.Forms.TextBox();
            this.proxyPasswordLabel = new System.Windows.Forms.Label();
            this.proxyPasswordTextBox = new System.Windows.Forms.TextBox();
            this.ftpServerLabel = new System.Windows.Forms.Label();
            this.ftpServerTextBox = new System.Windows.Forms.TextBox();
            this.ftpUserNameLabel = new System.Windows.Forms.Label();
            this.ftpUserNameTextBox = new System.Windows.Forms.TextBox();
            this.ftpPasswordLabel = new System.Windows.Forms.Label();
            this.ftpPasswordTextBox = new System.Windows.Forms.TextBox();
            this.ftpPortLabel = new System.Windows.Forms.Label();
            this.ftpPortTextBox = new System.Windows.Forms.TextBox();
            this.recordingSourceLabel = new System.Windows.Forms.Label();
            this.recordingSourceTextBox = new System.Windows.Forms.TextBox();
            this.audioOutputLabel = new System.Windows.Forms.Label();
            this.audioOutputTextBox = new System.Windows.Forms.TextBox();
            this.disclaimerFileLabel = new System.Windows.Forms.Label();
            this.disclaimerFileComboBox = new System.Windows.Forms.ComboBox();
            this.disclaimerVolumeLabel = new System.Windows.Forms.Label();
            this.disclaimerVolumeTextBox = new System.Windows.Forms.TextBox();
            this.playDisclaimerCheckBox = new System.Windows.Forms.CheckBox();
            this.silenceThresholdLabel = new System.Windows.Forms.Label();
            this.silenceThresholdTextBox = new System.Windows.Forms.TextBox();
            this.silenceTimeoutLabel = new System.Windows.Forms.Label();
            this.silenceTimeoutTextBox = new System.Windows.Forms.TextBox();
            this.recordingReminderLabel = new System.Windows.Forms.Label();
            this.recordingReminderTextBox = new System.Windows.Forms.TextBox();
            this.autoRecordDelayLabel = new System.Windows.Forms.Label();
            this.autoRecordDelayTextBox = new System.Windows.Forms.TextBox();
            this.alwaysOnTopCheckBox = new System.Windows.Forms.CheckBox();
            this.appendModeLabel = new System.Windows.Forms.Label();
            this.appendModeTextBox = new System.Windows.Forms.TextBox();
            this.etfPathLabel = new System.Windows.Forms.Label();
            this.etfPathTextBox = new System.Windows.Forms.TextBox();
            this.waveFileDirectoryLabel = new System.Windows.Forms.Label();
            this.waveFileDirectoryTextBox = new System.Windows.Forms.TextBox();
            this.okButton = new System.Windows.Forms.Button();
            this.cancelButton = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // webServiceUrlLabel
            // 
            this.webServiceUrlLabel.AutoSize = true;
            this.webServiceUrlLabel.Location = new System.Drawing.Point(11, 13);
            this.webServiceUrlLabel.Name = "webServiceUrlLabel";
            this.webServiceUrlLabel.Size = new System.Drawing.Size(97, 17);
            this.webServiceUrlLabel.TabIndex = 0;
            this.webServiceUrlLabel.Text = "Web service URL";
            // 
            // webServiceUrlTextBox
            // 
            this.webServiceUrlTextBox.Location = new System.Drawing.Point(195, 11);
            this.webServiceUrlTextBox.Name = "webServiceUrlTextBox";
            this.webServiceUrlTextBox.Size = new System.Drawing.Size(300, 20);
            this.webServiceUrlTextBox.TabIndex = 1;
            // 
            // proxyTypeLabel
            // 
            this.proxyTypeLabel.AutoSize = true;
            this.proxyTypeLabel.Location = new System.Drawing.Point(11, 39);
            this.proxyTypeLabel.Name = "proxyTypeLabel";
            this.proxyTypeLabel.Size = new System.Drawing.Size(61, 17);
            this.proxyTypeLabel.TabIndex = 2;
            this.proxyTypeLabel.Text = "Proxy type";
            // 
            // proxyTypeComboBox
            // 
            this.proxyTypeComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.proxyTypeComboBox.Items.AddRange(new object[] {
            "Default proxy",
            "Custom proxy with user name and password",
            "Custom anonymous proxy"});
            this.proxyTypeComboBox.Location = new System.Drawing.Point(195, 37);
            this.proxyTypeComboBox.Name = "proxyTypeComboBox";
            this.proxyTypeComboBox.Size = new System.Drawing.Size(300, 21);
            this.proxyTypeComboBox.TabIndex = 3;
            // 
            // proxyServerLabel
            // 
            this.proxyServerLabel.AutoSize = true;
            this.proxyServerLabel.Location = new System.Drawing.Point(11, 66);
            this.proxyServerLabel.Name = "proxyServerLabel";
            this.proxyServerLabel.Size = new System.Drawing.Size(73, 17);
            this.proxyServerLabel.TabIndex = 4;
            this.proxyServerLabel.Text = "Proxy server";
            // 
            // proxyServerTextBox
            // 
            this.proxyServerTextBox.Location = new System.Drawing.Point(195, 64);
            this.proxyServerTextBox.Name = "proxyServerTextBox";
            this.proxyServerTextBox.Size = new System.Drawing.Size(300, 20);
            this.proxyServerTextBox.TabIndex = 5;
            // 
            // proxyUserNameLabel
            // 
            this.proxyUserNameLabel.AutoSize = true;
            this.proxyUserNameLabel.Location = new System.Drawing.Point(11, 92);
            this.proxyUserNameLabel.Name = "proxyUserNameLabel";
            this.proxyUserNameLabel.Size = new System.Drawing.Size(96, 17);
            this.proxyUserNameLabel.TabIndex = 6;
            this.proxyUserNameLabel.Text = "Proxy user name";
            // 
            // proxyUserNameTextBox
            // 
            this.proxyUserNameTextBox.Location = new System.Drawing.Point(195, 90);
            this.proxyUserNameTextBox.Name = "proxyUserNameTextBox";
            this.proxyUserNameTextBox.Size = new System.Drawing.Size(300, 20);
            this.proxyUserNameTextBox.TabIndex = 7;
            // 
            // proxyPasswordLabel
            // 
            this.proxyPasswordLabel.AutoSize = true;
            this.proxyPasswordLabel.Location = new System.Drawing.Point(11, 118);
            this.proxyPasswordLabel.Name = "proxyPasswordLabel";
            this.proxyPasswordLabel.Size = new System.Drawing.Size(89, 17);
            this.proxyPasswordLabel.TabIndex = 8;
            this.proxyPasswordLabel.Text = "Proxy password";
            // 
            // proxyPasswordTextBox
            // 
            this.proxyPasswordTextBox.Location = new System.Drawing.Point(195, 116);
            this.proxyPasswordTextBox.Name = "proxyPasswordTextBox";
            this.proxyPasswordTextBox.Size = new System.Drawing.Size(300, 20);
            this.proxyPasswordTextBox.TabIndex = 9;
            this.proxyPasswordTextBox.UseSystemPasswordChar = true;
            // 
            // ftpServerLabel
            // 
            this.ftpServerLabel.AutoSize = true;
            this.ftpServerLabel.Location = new System.Drawing.Point(11, 144);
            this.ftpServerLabel.Name = "ftpServerLabel";
            this.ftpServerLabel.Size = new System.Drawing.Size(121, 17);
            this.ftpServerLabel.TabIndex = 10;
            this.ftpServerLabel.Text = "FTP server (override)";
            // 
            // ftpServerTextBox
            // 
            this.ftpServerTextBox.Location = new System.Drawing.Point(195, 142);
            this.ftpServerTextBox.Name = "ftpServerTextBox";
            this.ftpServerTextBox.Size = new System.Drawing.Size(300, 20);
            this.ftpServerTextBox.TabIndex = 11;
            // 
            // ftpUserNameLabel
            // 
            this.ftpUserNameLabel.AutoSize = true;
            this.ftpUserNameLabel.Location = new System.Drawing.Point(11, 170);
            this.ftpUserNameLabel.Name = "ftpUserNameLabel";
            this.ftpUserNameLabel.Size = new System.Drawing.Size(144, 17);
            this.ftpUserNameLabel.TabIndex = 12;
            this.ftpUserNameLabel.Text = "FTP user name (override)";
            // 
            // ftpUserNameTextBox
            // 
            this.ftpUserNameTextBox.Location = new System.Drawing.Point(195, 168);
            this.ftpUserNameTextBox.Name = "ftpUserNameTextBox";
            this.ftpUserNameTextBox.Size = new System.Drawing.Size(300, 20);
            this.ftpUserNameTextBox.TabIndex = 13;
            // 
            // ftpPasswordLabel
            // 
            this.ftpPasswordLabel.AutoSize = true;
            this.ftpPasswordLabel.Location = new System.Drawing.Point(11, 196);
            this.ftpPasswordLabel.Name = "ftpPasswordLabel";
            this.ftpPasswordLabel.Size = new System.Drawing.Size(137, 17);
            this.ftpPasswordLabel.TabIndex = 14;
            this.ftpPasswordLabel.Text = "FTP password (override)";
            // 
            // ftpPasswordTextBox
            // 
            this.ftpPasswordTextBox.Location = new System.Drawing.Point(195, 194);
            this.ftpPasswordTextBox.Name = "ftpPasswordTextBox";
            this.ftpPasswordTextBox.Size = new System.Drawing.Size(300, 20);
            this.ftpPasswordTextBox.TabIndex = 15;
            this.ftpPasswordTextBox.UseSystemPasswordChar = true;
            // 
            // ftpPortLabel
            // 
            this.ftpPortLabel.AutoSize = true;
            this.ftpPortLabel.Location = new System.Drawing.Point(11, 222);
            this.ftpPortLabel.Name = "ftpPortLabel";
            this.ftpPortLabel.Size = new System.Drawing.Size(163, 17);
            this.ftpPortLabel.TabIndex = 16;
            this.ftpPortLabel.Text = "FTP port (override, 0 = none)";
            // 
            // ftpPortTextBox
            // 
            this.ftpPortTextBox.Location = new System.Drawing.Point(195, 220);
            this.ftpPortTextBox.Name = "ftpPortTextBox";
            this.ftpPortTextBox.Size = new System.Drawing.Size(300, 20);
            this.ftpPortTextBox.TabIndex = 17;
            // 
            // recordingSourceLabel
            // 
            this.recordingSourceLabel.AutoSize = true;
            this.recordingSourceLabel.Location = new System.Drawing.Point(11, 248);
            this.recordingSourceLabel.Name = "recordingSourceLabel";
            this.recordingSourceLabel.Size = new System.Drawing.Size(98, 17);
            this.recordingSourceLabel.TabIndex = 18;
            this.recordingSourceLabel.Text = "Recording source";
            // 
            // recordingSourceTextBox
            // 
            this.recordingSourceTextBox.Location = new System.Drawing.Point(195, 246);
            this.recordingSourceTextBox.Name = "recordingSourceTextBox";
            this.recordingSourceTextBox.Size = new System.Drawing.Size(300, 20);
            this.recordingSourceTextBox.TabIndex = 19;
            // 
            // audioOutputLabel
            // 
            this.audioOutputLabel.AutoSize = true;
            this.audioOutputLabel.Location = new System.Drawing.Point(11, 274);
            this.audioOutputLabel.Name = "audioOutputLabel";
            this.audioOutputLabel.Size = new System.Drawing.Size(75, 17);
            this.audioOutputLabel.TabIndex = 20;
            this.audioOutputLabel.Text = "Audio output";
            // 
            // audioOutputTextBox
            // 
            this.audioOutputTextBox.Location = new System.Drawing.Point(195, 272);
            this.audioOutputTextBox.Name = "audioOutputTextBox";
            this.audioOutputTextBox.Size = new System.Drawing.Size(300, 20);
            this.audioOutputTextBox.TabIndex = 21;
            // 
            // disclaimerFileLabel
            // 
            this.disclaimerFileLabel.AutoSize = true;
            this.disclaimerFileLabel.Location = new System.Drawing.Point(11, 300);
            this.disclaimerFileLabel.Name = "disclaimerFileLabel";
            this.disclaimerFileLabel.Size = new System.Drawing.Size(82, 17);
            this.disclaimerFileLabel.TabIndex = 22;
            this.disclaimerFileLabel.Text = "Disclaimer file";
            // 
            // disclaimerFileComboBox
            // 
            this.disclaimerFileComboBox.Location = new System.Drawing.Point(195, 298);
            this.disclaimerFileComboBox.Name = "disclaimerFileComboBox";
            this.disclaimerFileComboBox.Size = new System.Drawing.Size(300, 21);
            this.disclaimerFileComboBox.TabIndex = 23;
            // 
            // disclaimerVolumeLabel
            // 
            this.disclaimerVolumeLabel.AutoSize = true;
            this.disclaimerVolumeLabel.Location = new System.Drawing.Point(11, 327);
            this.disclaimerVolumeLabel.Name = "disclaimerVolumeLabel";
            this.disclaimerVolumeLabel.Size = new System.Drawing.Size(107, 17);
            this.disclaimerVolumeLabel.TabIndex = 24;
            this.disclaimerVolumeLabel.Text = "Disclaimer volume";
            // 
            // disclaimerVolumeTextBox
            // 
            this.disclaimerVolumeTextBox.Location = new System.Drawing.Point(195, 325);
            this.disclaimerVolumeTextBox.Name = "disclaimerVolumeTextBox";
            this.disclaimerVolumeTextBox.Size = new System.Drawing.Size(300, 20);
            this.disclaimerVolumeTextBox.TabIndex = 25;
            // 
            // playDisclaimerCheckBox
            // 
            this.playDisclaimerCheckBox.AutoSize = true;
            this.playDisclaimerCheckBox.Location = new System.Drawing.Point(195, 351);
            this.playDisclaimerCheckBox.Name = "playDisclaimerCheckBox";
            this.playDisclaimerCheckBox.Size = new System.Drawing.Size(192, 18);
            this.playDisclaimerCheckBox.TabIndex = 26;
            this.playDisclaimerCheckBox.Text = "Play disclaimer automatically";
            // 
            // silenceThresholdLabel
            // 
            this.silenceThresholdLabel.AutoSize = true;
            this.silenceThresholdLabel.Location = new System.Drawing.Point(11, 377);
            this.silenceThresholdLabel.Name = "silenceThresholdLabel";
            this.silenceThresholdLabel.Size = new System.Drawing.Size(98, 17);
            this.silenceThresholdLabel.TabIndex = 27;
            this.silenceThresholdLabel.Text = "Silence threshold";
            // 
            // silenceThresholdTextBox
            // 
            this.silenceThresholdTextBox.Location = new System.Drawing.Point(195, 375);
            this.silenceThresholdTextBox.Name = "silenceThresholdTextBox";
            this.silenceThresholdTextBox.Size = new System.Drawing.Size(300, 20);
            this.silenceThresholdTextBox.TabIndex = 28;
            // 
            // silenceTimeoutLabel
            // 
            this.silenceTimeoutLabel.AutoSize = true;
            this.silenceTimeoutLabel.Location = new System.Drawing.Point(11, 403);
            this.silenceTimeoutLabel.Name = "silenceTimeoutLabel";
            this.silenceTimeoutLabel.Size = new System.Drawing.Size(146, 17);
            this.silenceTimeoutLabel.TabIndex = 29;
            this.silenceTimeoutLabel.Text = "Silence timeout (seconds)";
            // 
            // silenceTimeoutTextBox
            // 
            this.silenceTimeoutTextBox.Location = new System.Drawing.Point(195, 401);
            this.silenceTimeoutTextBox.Name = "silenceTimeoutTextBox";
            this.silenceTimeoutTextBox.Size = new System.Drawing.Size(300, 20);
            this.silenceTimeoutTextBox.TabIndex = 30;
            // 
            // recordingReminderLabel
            // 
            this.recordingReminderLabel.AutoSize = true;
            this.recordingReminderLabel.Location = new System.Drawing.Point(11, 429);
            this.recordingReminderLabel.Name = "recordingReminderLabel";
            this.recordingReminderLabel.Size = new System.Drawing.Size(169, 17);
            this.recordingReminderLabel.TabIndex = 31;
            this.recordingReminderLabel.Text = "Recording reminder (seconds)";
            // 
            // recordingReminderTextBox
            // 
            this.recordingReminderTextBox.Location = new System.Drawing.Point(195, 427);
            this.recordingReminderTextBox.Name = "recordingReminderTextBox";
            this.recordingReminderTextBox.Size = new System.Drawing.Size(300, 20);
            this.recordingReminderTextBox.TabIndex = 32;
            // 
            // autoRecordDelayLabel
            // 
            this.autoRecordDelayLabel.AutoSize = true;
            this.autoRecordDelayLabel.Location = new System.Drawing.Point(11, 455);
            this.autoRecordDelayLabel.Name = "autoRecordDelayLabel";
            this.autoRecordDelayLabel.Size = new System.Drawing.Size(159, 17);
            this.autoRecordDelayLabel.TabIndex = 33;
            this.autoRecordDelayLabel.Text = "Auto-record delay (seconds)";
            // 
            // autoRecordDelayTextBox
            // 
            this.autoRecordDelayTextBox.Location = new System.Drawing.Point(195, 453);
            this.autoRecordDelayTextBox.Name = "autoRecordDelayTextBox";
            this.autoRecordDelayTextBox.Size = new System.Drawing.Size(300, 20);
            this.autoRecordDelayTextBox.TabIndex = 34;
            // 
            // alwaysOnTopCheckBox
            // 
            this.alwaysOnTopCheckBox.AutoSize = true;
            this.alwaysOnTopCheckBox.Location = new System.Drawing.Point(195, 479);
            this.alwaysOnTopCheckBox.Name = "alwaysOnTopCheckBox";
            this.alwaysOnTopCheckBox.Size = new System.Drawing.Size(106, 18);
            this.alwaysOnTopCheckBox.TabIndex = 35;
            this.alwaysOnTopCheckBox.Text = "Always on top";
            // 
            // appendModeLabel
            // 
            this.appendModeLabel.AutoSize = true;
            this.appendModeLabel.Location = new System.Drawing.Point(11, 505);
            this.appendModeLabel.Name = "appendModeLabel";
            this.appendModeLabel.Size = new System.Drawing.Size(178, 17);
            this.appendModeLabel.TabIndex = 36;
            this.appendModeLabel.Text = "Append/export mode (0, 1 or 2)";
            // 
            // appendModeTextBox
            // 
            this.appendModeTextBox.Location = new System.Drawing.Point(195, 503);
            this.appendModeTextBox.Name = "appendModeTextBox";
            this.appendModeTextBox.Size = new System.Drawing.Size(300, 20);
            this.appendModeTextBox.TabIndex = 37;
            // 
            // etfPathLabel
            // 
            this.etfPathLabel.AutoSize = true;
            this.etfPathLabel.Location = new System.Drawing.Point(11, 531);
            this.etfPathLabel.Name = "etfPathLabel";
            this.etfPathLabel.Size = new System.Drawing.Size(51, 17);
            this.etfPathLabel.TabIndex = 38;
            this.etfPathLabel.Text = "ETF path";
            // 
            // etfPathTextBox
            // 
            this.etfPathTextBox.Location = new System.Drawing.Point(195, 529);
            this.etfPathTextBox.Name = "etfPathTextBox";
            this.etfPathTextBox.Size = new System.Drawing.Size(300, 20);
            this.etfPathTextBox.TabIndex = 39;
            // 
            // waveFileDirectoryLabel
            // 
            this.waveFileDirectoryLabel.AutoSize = true;
            this.waveFileDirectoryLabel.Location = new System.Drawing.Point(11, 557);
            this.waveFileDirectoryLabel.Name = "waveFileDirectoryLabel";
            this.waveFileDirectoryLabel.Size = new System.Drawing.Size(90, 17);
            this.waveFileDirectoryLabel.TabIndex = 40;
            this.waveFileDirectoryLabel.Text = "Wave file folder";
            // 
            // waveFileDirectoryTextBox
            // 
            this.waveFileDirectoryTextBox.Location = new System.Drawing.Point(195, 555);
            this.waveFileDirectoryTextBox.Name = "waveFileDirectoryTextBox";
            this.waveFileDirectoryTextBox.Size = new System.Drawing.Size(300, 20);
            this.waveFileDirectoryTextBox.TabIndex = 41;
            // 
            // okButton
            // 
            this.okButton.Location = new System.Drawing.Point(336, 584);
            this.okButton.Name = "okButton";
            this.okButton.Size = new System.Drawing.Size(75, 23);
            this.okButton.TabIndex = 43;
            this.okButton.Text = "OK";
            this.okButton.Click += new System.EventHandler(this.okButton_Click);
            // 
            // cancelButton
            // 
            this.cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.cancelButton.Location = new System.Drawing.Point(417, 584);
            this.cancelButton.Name = "cancelButton";
            this.cancelButton.Size = new System.Drawing.Size(75, 23);
            this.cancelButton.TabIndex = 42;
            this.cancelButton.Text = "Cancel";
            this.cancelButton.Click += new System.EventHandler(this.cancelButton_Click);
            // 
            // TraceVoiceSettings
            // 
            this.AcceptButton = this.okButton;
            this.CancelButton = this.cancelButton;
            this.ClientSize = new System.Drawing.Size(506, 621);
            this.Controls.Add(this.webServiceUrlLabel);
            this.Controls.Add(this.webServiceUrlTextBox);
            this.Controls.Add(this.proxyTypeLabel);
            this.Controls.Add(this.proxyTypeComboBox);
            this.Controls.Add(this.proxyServerLabel);
            this.Controls.Add(this.proxyServerTextBox);
            this.Controls.Add(this.proxyUserNameLabel);
            this.Controls.Add(this.proxyUserNameTextBox);
            this.Controls.Add(this.proxyPasswordLabel);
            this.Controls.Add(this.proxyPasswordTextBox);
            this.Controls.Add(this.ftpServerLabel);
            this.Controls.Add(this.ftpServerTextBox);
            this.Controls.Add(this.ftpUserNameLabel);
            this.Controls.Add(this.ftpUserNameTextBox);
            this.Controls.Add(this.ftpPasswordLabel);
            this.Controls.Add(this.ftpPasswordTextBox);
            this.Controls.Add(this.ftpPortLabel);
            this.Controls.Add(this.ftpPortTextBox);
            this.Controls.Add(this.recordingSourceLabel);
            this.Controls.Add(this.recordingSourceTextBox);
            this.Controls.Add(this.audioOutputLabel);
            this.Controls.Add(this.audioOutputTextBox);
            this.Controls.Add(this.disclaimerFileLabel);
            this.Controls.Add(this.disclaimerFileComboBox);
            this.Controls.Add(this.disclaimerVolumeLabel);
            this.Controls.Add(this.disclaimerVolumeTextBox);
            this.Controls.Add(this.playDisclaimerCheckBox);
            this.Controls.Add(this.silenceThresholdLabel);
            this.Controls.Add(this.silenceThresholdTextBox);
            this.Controls.Add(this.silenceTimeoutLabel);
            this.Controls.Add(this.silenceTimeoutTextBox);
            this.Controls.Add(this.recordingReminderLabel);
            this.Controls.Add(this.recordingReminderTextBox);
            this.Controls.Add(this.autoRecordDelayLabel);
            this.Controls.Add(this.autoRecordDelayTextBox);
            this.Controls.Add(this.alwaysOnTopCheckBox);
            this.Controls.Add(this.appendModeLabel);
            this.Controls.Add(this.appendModeTextBox);
            this.Controls.Add(this.etfPathLabel);
            this.Controls.Add(this.etfPathTextBox);
            this.Controls.Add(this.waveFileDirectoryLabel);
            this.Controls.Add(this.waveFileDirectoryTextBox);
            this.Controls.Add(this.cancelButton);
            this.Controls.Add(this.okButton);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "TraceVoiceSettings";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Trace Voice Settings";
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
