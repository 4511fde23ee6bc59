using System;
using System.IO;
using System.IO.Pipes;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using LandaRen.TraceVoice.Lib;
using MelmeTia.Controls;
using Telerik.WinControls.UI;
using Xunit;
using static MelmeTia.Tests.Ui;

namespace MelmeTia.Tests
{
    /// <summary>Issue 14: indexing jobs.</summary>
    public class IndexingTests
    {
        private const string User = "jdoe", Passphrase = "the quick brown fox jumps";

        [Fact]
        public void SearchListsMatchesAndAChoiceFillsAndLocksTheFieldsUntilRemoved()
        {
            Sta(() =>
            {
                Settings();
                TraceVoiceMain main = Start(User, Passphrase);
                Call(main, "DoSearch");
                Assert.Contains("No data entered into search fields", string.Join(";", Messages));

                Find<Control>(main.indexControl, "patientLastNameTextBox").Text = "Gar";
                Call(main, "TraceVoiceMain_KeyDown", main, new KeyEventArgs(Keys.Control | Keys.F));
                var results = Get<SearchResultsControl>(main, "searchResultsControl");
                var grid = Find<RadGridView>(results, "searchResultsGridView");
                Assert.Equal(2, grid.Rows.Count);
                Assert.NotNull(grid.Columns["HL7Icon"]);
                // The settings made after binding hold once the results are on screen.
                Assert.False(grid.Columns["VisitID"].IsVisible);
                Assert.Equal("Last", grid.Columns["LastName"].HeaderText);

                grid.ClearSelection();
                grid.Rows[0].Selected = true;
                Call(results, "searchResultsGridView_DoubleClick", grid, EventArgs.Empty);
                Control lastName = Find<Control>(main.indexControl, "patientLastNameTextBox");
                Assert.Equal("Garcia", lastName.Text);
                Assert.False(lastName.Enabled);

                Call(main, "removeIndexedPatient_LinkClicked", null, null);
                lastName = Find<Control>(main.indexControl, "patientLastNameTextBox");
                Assert.Equal(string.Empty, lastName.Text);
                Assert.True(lastName.Enabled);
            });
        }

        [Fact]
        public void TheIndexingFormHoldsTheServicesStandardAndCustomFields()
        {
            Sta(() =>
            {
                Settings();
                TraceVoiceMain main = Start(User, Passphrase);
                foreach (string name in new[] { "patientLastNameTextBox", "medicalRecordNumberTextBox", "admitDate", "T101", "N102", "S103", "B104", "A106" })
                {
                    Assert.NotEmpty(main.indexControl.Controls.Find(name, true));
                }
                Assert.IsType<RenbeTra.SmartFieldPackEditor.DateTimePack.DateTimePicker>(Find<Control>(main.indexControl, "D105"));
                Assert.Contains("Blue Plan", Find<ComboBox>(main.indexControl, "payerComboBox").Items.Cast<object>().Select(item => item.ToString()));
                Assert.True(File.Exists(main.standardFieldsCacheFile) && File.Exists(main.customFieldsCacheFile));
            });
        }

        [Fact]
        public void ChosenNotificationsAreStoredWithTheRecording()
        {
            Sta(() =>
            {
                Settings();
                TraceVoiceMain main = Start(User, Passphrase);
                string trackingNumber = Record(main);
                Select(main, trackingNumber);
                Call(main, "notifyLinkLabel_LinkClicked", null, null);
                var tree = Find<TreeView>(Get<NotificationControl>(main, "notificationControl"), "tvNotifyList");
                Assert.Equal(new[] { "Cardiology Nurses", "Billing", "Ann Smith" }, tree.Nodes.Cast<TreeNode>().Select(node => node.Text));

                tree.Nodes[0].Checked = true;
                tree.Nodes[2].Checked = true;
                Call(Listed(main, trackingNumber), "saveLocalPictureBox_Click", null, null);
                var data = (localhost.RecordingData)Utility.GetObjectFromFile(UserManager.GetUserWorkingEncryptedData(User, trackingNumber, 1).FullName);
                Assert.Equal(new object[] { "7|S", "asmith|R" }, data.NotificationItems);

                Call(main, "notifyLinkLabel_LinkClicked", null, null);
                Assert.Equal(new[] { true, false, true }, tree.Nodes.Cast<TreeNode>().Select(node => node.Checked));
            });
        }

        [Fact]
        public void PhoneIsOfferedWhenItsUsbDeviceIsConnected()
        {
            Sta(() =>
            {
                Settings();
                Environment.SetEnvironmentVariable("USBLIB_DEVICES", "USB Audio Device|USB_P2PC Adapter");
                try
                {
                    TraceVoiceMain main = Start(User, Passphrase);
                    Assert.False(Get<RadMenuItem>(main, "radMenuItemMicrophone").Enabled);
                    Get<RadMenuItem>(main, "radMenuItemPhone").PerformClick();
                    Assert.Equal("USB_P2PC", Setting(UserSettingsEnum.RecordingSource));
                    Assert.True(Get<RadMenuItem>(main, "radMenuItemPhone").IsChecked);
                    Assert.False(Get<bool>(Get<object>(main.recordingControl, "AudioUtility"), "DefaultedToInputDeviceZero"));
                }
                finally
                {
                    Environment.SetEnvironmentVariable("USBLIB_DEVICES", null);
                }
            });
        }
    }

    /// <summary>The phone unplugged while auto-recording, and plugged in again (the device list in a file, as a user unplugs it).</summary>
    public class UnplugTests
    {
        [Fact]
        public void UnpluggingThePhoneAlertsAndAutoRecordingStartsAgainOncePluggedIn()
        {
            const string phone = "USB Audio Device|USB_P2PC Adapter";
            string devices = Path.Combine(Path.GetTempPath(), "melmetia-usb.txt");
            File.WriteAllText(devices, phone);
            Environment.SetEnvironmentVariable("USBLIB_DEVICES_FILE", devices);
            try
            {
                Sta(() =>
                {
                    Settings(UserSettingsEnum.RecordingSource, "USB_P2PC");
                    OnMessage = text => { if (text.Contains("unplugged")) { File.WriteAllText(devices, phone); } };
                    TraceVoiceMain main = Start("asmith", "a long enough pass phrase");
                    WaitFor(() => main.recordingControl.CurrentRecordingState != Recordings.RecordingStateEnum.Stopped);
                    string first = main.recordingControl.TrackingNumber;

                    File.WriteAllText(devices, string.Empty);
                    WaitFor(() => main.recordingControl.TrackingNumber != first);
                    Assert.Contains("unplugged", string.Join(";", Messages));
                    Assert.NotEqual(Recordings.RecordingStateEnum.Stopped, main.recordingControl.CurrentRecordingState);
                });
            }
            finally
            {
                Environment.SetEnvironmentVariable("USBLIB_DEVICES_FILE", null);
            }
        }
    }

    /// <summary>Issues 12 and 14: the MRN hand-over (first collection: the pipe needs the run's first main window).</summary>
    public class HandOverTests
    {
        [Fact]
        public void AnMrnFromTheCommandLineThePipeAndTheLoadFileIsSearched()
        {
            Sta(() =>
            {
                Settings();
                TraceVoiceMain main = Start("jdoe", "the quick brown fox jumps", form => form.MRNSet = "M9001");
                Func<string> lastName = () => Find<Control>(main.indexControl, "patientLastNameTextBox").Text;
                WaitFor(() => lastName() == "Garcia");

                using (var client = new NamedPipeClientStream(".", "TraceVoice_PipeType1", PipeDirection.Out))
                {
                    client.Connect(5000);
                    byte[] mrn = Encoding.UTF8.GetBytes("M9003");
                    client.Write(mrn, 0, mrn.Length);
                }
                WaitFor(() => lastName() == "Nguyen");

                string loadFile = Path.Combine(Utility.AppDirectory.FullName, "patientloadfile.txt");
                File.WriteAllText(loadFile, "M9002");
                WaitFor(() => lastName() == "Garner");
                Assert.False(File.Exists(loadFile));
            });
        }
    }
}
