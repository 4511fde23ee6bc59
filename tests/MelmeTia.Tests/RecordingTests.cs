using System.IO;
using System.Linq;
using System.Windows.Forms;
using LandaRen.TraceVoice.Lib;
using MelmeTia.Controls;
using MelmeTia.Recordings;
using Telerik.WinControls.UI;
using Xunit;
using static MelmeTia.Tests.Ui;

namespace MelmeTia.Tests
{
    /// <summary>Issue 13: recording jobs.</summary>
    public class RecordingTests
    {
        private const string User = "jdoe", Passphrase = "the quick brown fox jumps";

        private static string Working(string name)
        {
            return Path.Combine(UserManager.GetUserWorkingFolder(User).FullName, name);
        }

        [Fact]
        public void RecPauseAndStopMakeANotSavedRecordingWithANewTrackingNumber()
        {
            Sta(() =>
            {
                Settings();
                TraceVoiceMain main = Start(User, Passphrase);
                Find<Button>(main.recordingControl, "recordButton").PerformClick();
                string trackingNumber = main.recordingControl.TrackingNumber;
                Assert.Equal("TN: " + trackingNumber, Get<Label>(main, "trackingNumberLabel").Text);
                Find<Button>(main.recordingControl, "pauseButton").PerformClick();
                Assert.Equal(RecordingStateEnum.Paused, main.recordingControl.CurrentRecordingState);
                Find<Button>(main.recordingControl, "pauseButton").PerformClick();
                Assert.Equal(RecordingStateEnum.Recording, main.recordingControl.CurrentRecordingState);
                Pump(3000);
                Find<Button>(main.recordingControl, "recordButton").PerformClick();
                WaitFor(() => Listed(main, trackingNumber) != null);
                Assert.Equal(TraceVoiceMain.NOT_SAVED_STATUS_TEXT, Listed(main, trackingNumber).statusLabel.Text);
            });
        }

        [Fact]
        public void AutoRecordStartsByItselfWhereTheTeamFlagsSaySo()
        {
            Sta(() =>
            {
                Settings();
                TraceVoiceMain main = Start("asmith", "a long enough pass phrase");
                WaitFor(() => main.recordingControl.CurrentRecordingState != RecordingStateEnum.Stopped);
                Assert.True(main.AutoRecordEnabled && main.AutoRecordAutoSaveEnabled);
                Assert.False(Find<Button>(main.recordingControl, "recordButton").Visible);
                Assert.Equal("10", Setting(UserSettingsEnum.PauseTimeoutSeconds));
            });
        }

        [Fact]
        public void TheDisclaimerPlaysAtTheStartWhenSetAndOnMsg()
        {
            Sta(() =>
            {
                Settings(UserSettingsEnum.PlayDisclaimerAutomatically, "True");
                // A first start: the disclaimer is not yet in the Disclaimers folder.
                File.Delete(Path.Combine(Utility.DisclaimerDirectory.FullName, Disclaimer.DEFAULT_DISCLAIMER_FILE));
                TraceVoiceMain main = Start(User, Passphrase);
                var editor = Get<AudioSoundEditor.AudioSoundEditor>(main.recordingControl, "audioSoundEditor1");
                Find<Button>(main.recordingControl, "recordButton").PerformClick();
                Assert.Equal(AudioSoundEditor.enumPlaybackStatus.PLAYBACK_PLAYING, editor.GetPlaybackStatus());
                WaitFor(() => editor.GetPlaybackStatus() == AudioSoundEditor.enumPlaybackStatus.PLAYBACK_STOPPED);
                Find<Button>(main.recordingControl, "playMessageButton").PerformClick();
                Assert.Equal(AudioSoundEditor.enumPlaybackStatus.PLAYBACK_PLAYING, editor.GetPlaybackStatus());
            });
        }

        [Fact]
        public void ASelectedRecordingPlaysBackAndAnAppendedTakeIsMergedIntoIt()
        {
            Sta(() =>
            {
                Settings();
                TraceVoiceMain main = Start(User, Passphrase);
                string trackingNumber = Record(main);
                Select(main, trackingNumber);
                var playback = Get<PlaybackControl>(main, "playbackControl");
                WaitFor(() => main.RecordingDurationWithoutPauses == "00:00:03");
                Find<Button>(playback, "playButton").PerformClick();
                Assert.Equal("Pause", Find<Button>(playback, "playButton").Text);

                var encrypted = new FileInfo(Working(trackingNumber + "_1.enc"));
                long before = encrypted.Length;
                Find<Button>(playback, "appendButton").PerformClick();
                Pump(3000);
                Find<Button>(main.recordingControl, "recordButton").PerformClick();
                WaitFor(() => { encrypted.Refresh(); return encrypted.Length > before * 3 / 2; });
            });
        }

        [Fact]
        public void QuickSaveKeepsTheIndexDataForTheNextStart()
        {
            Sta(() =>
            {
                Settings();
                TraceVoiceMain main = Start(User, Passphrase);
                string trackingNumber = Record(main);
                Select(main, trackingNumber);
                Find<Control>(main.indexControl, "patientLastNameTextBox").Text = "Quickly";
                Call(Listed(main, trackingNumber), "saveLocalPictureBox_Click", null, null);
                main.Dispose();

                TraceVoiceMain next = Start(User, Passphrase, clean: false);
                WaitFor(() => Listed(next, trackingNumber) != null);
                Assert.Equal("Quickly", Listed(next, trackingNumber).nameLabel.Text);
            });
        }

        [Fact]
        public void SaveRefusesAMissingRequiredFieldThenUploadsAndRecordsTheRecording()
        {
            Sta(() =>
            {
                Settings();
                TraceVoiceMain main = Start(User, Passphrase);
                string trackingNumber = Record(main);
                Select(main, trackingNumber);
                using (AnswerDialogs())
                {
                    Call(Listed(main, trackingNumber), "saveFinalPictureBox_Click", null, null);
                }
                Assert.Contains(Utility.REQUIRED_FIELDS_MISSING, string.Join(";", Messages));

                Index(main, "Saved", "M1");
                Call(Listed(main, trackingNumber), "saveFinalPictureBox_Click", null, null);
                WaitFor(() => Listed(main, trackingNumber) != null && Listed(main, trackingNumber).IsSaved);
                Assert.True(File.Exists(Path.Combine(DataFolder, "recordings", trackingNumber + ".xml")));
                Assert.True(File.Exists(Path.Combine(DataFolder, "ftp", "PCCall", trackingNumber + "_1.enc")));
            });
        }

        [Fact]
        public void SaveAllSavesEveryCompleteUnsavedRecording()
        {
            Sta(() =>
            {
                Settings();
                TraceVoiceMain main = Start(User, Passphrase);
                Index(main, "First", "M1");
                string first = Record(main);
                Index(main, "Second", "M2");
                string second = Record(main);
                using (AnswerDialogs())
                {
                    Get<RadMenuItem>(main, "radMenuItemSaveAll").PerformClick();
                    WaitFor(() => Listed(main, first) != null && Listed(main, first).IsSaved && Listed(main, second) != null && Listed(main, second).IsSaved);
                }
            });
        }

        [Fact]
        public void WithNoRecordingsSaveAllReturnsToTheListAndClosingStillRemovesOldArchives()
        {
            Sta(() =>
            {
                Settings();
                TraceVoiceMain main = Start(User, Passphrase);
                Assert.Empty(main.recordingInfoControlsCollection);
                Get<RadMenuItem>(main, "radMenuItemSaveAll").PerformClick();
                WaitFor(() => !Get<Panel>(main, "bottomControlsPanel").Controls.Contains(Get<Control>(main, "loadingControl")));
                Assert.DoesNotContain("An error occurred", string.Join(";", Messages));

                string oldArchive = Path.Combine(Utility.ArchiveDirectory.FullName, "old_1.enc");
                File.WriteAllText(oldArchive, "old");
                File.SetCreationTime(oldArchive, System.DateTime.Now.AddDays(-31));
                File.SetLastWriteTime(oldArchive, System.DateTime.Now.AddDays(-31));
                main.Close();
                Assert.False(File.Exists(oldArchive));
            });
        }

        [Fact]
        public void ExitWhileRecordingKeepsTheTakeAndLeavesNothingBehind()
        {
            Sta(() =>
            {
                Settings();
                // Many recent archive files slow the close cleanup, so the list reload ends after the window is gone.
                string[] recent = Enumerable.Range(0, 3000).Select(i => Path.Combine(Utility.ArchiveDirectory.FullName, "recent" + i + ".enc")).ToArray();
                foreach (string file in recent) { File.WriteAllText(file, string.Empty); }
                try
                {
                    TraceVoiceMain main = Start(User, Passphrase);
                    Record(main);
                    Find<Button>(main.recordingControl, "recordButton").PerformClick();
                    string trackingNumber = main.recordingControl.TrackingNumber;
                    Pump(3000);
                    Get<RadMenuItem>(main, "radMenuItemExit").PerformClick();
                    Assert.True(main.IsDisposed);
                    Pump(3000);
                    Assert.Contains("You are currently recording", string.Join(";", Messages));
                    Assert.DoesNotContain("An error occurred", string.Join(";", Messages));
                    Assert.True(File.Exists(Working(trackingNumber + "_1.enc")));
                }
                finally
                {
                    foreach (string file in recent) { File.Delete(file); }
                }
            });
        }

        [Fact]
        public void ASelectedRecordingIsDeletedWhereTheFlagsAllowIt()
        {
            Sta(() =>
            {
                Settings();
                TraceVoiceMain main = Start(User, Passphrase);
                string trackingNumber = Record(main);
                Select(main, trackingNumber);
                Assert.True(Get<bool>(main, "CanDeleteRecordings"));
                using (AnswerDialogs())
                {
                    Call(Listed(main, trackingNumber), "deletePictureBox_Click", null, null);
                    WaitFor(() => Listed(main, trackingNumber) == null);
                }
                Assert.Empty(Directory.GetFiles(UserManager.GetUserWorkingFolder(User).FullName, trackingNumber + "_*"));
            });
        }

        [Fact]
        public void ClosingEncryptsLeftoversArchivesSavedAndStrandedOnesAndRemovesOldArchives()
        {
            Sta(() =>
            {
                Settings();
                TraceVoiceMain main = Start(User, Passphrase);
                Index(main, "Closing", "M3");
                string trackingNumber = Record(main);
                Select(main, trackingNumber);
                Call(Listed(main, trackingNumber), "saveFinalPictureBox_Click", null, null);
                WaitFor(() => Listed(main, trackingNumber) != null && Listed(main, trackingNumber).IsSaved);
                File.Copy(Path.Combine(Utility.DisclaimerDirectory.FullName, "disclaimer.wav"), Working("leftover_1.wma"));
                string oldArchive = Path.Combine(Utility.ArchiveDirectory.FullName, "old_1.enc");
                File.WriteAllText(oldArchive, "old");
                File.WriteAllText(Working("stranded_1.enc"), "stranded");
                foreach (string file in new[] { oldArchive, Working("stranded_1.enc") })
                {
                    File.SetCreationTime(file, System.DateTime.Now.AddDays(-31));
                    File.SetLastWriteTime(file, System.DateTime.Now.AddDays(-31));
                }

                main.Close();
                Assert.False(File.Exists(oldArchive));
                Assert.True(File.Exists(Path.Combine(UserManager.GetUserArchiveFolder(User).FullName, "stranded_1.enc")));
                Assert.True(File.Exists(Working("leftover_1.enc")));
                Assert.False(File.Exists(Working("leftover_1.wma")));
                Assert.True(File.Exists(Path.Combine(UserManager.GetUserArchiveFolder(User).FullName, trackingNumber + "_1_data.enc")));
            });
        }

        [Fact]
        public void ExportWritesTheRecentRecordingsToTheChosenFile()
        {
            Sta(() =>
            {
                Settings();
                string exported = Path.Combine(Path.GetTempPath(), "melmetia-export.csv");
                File.Delete(exported);
                TraceVoiceMain main = Start(User, Passphrase);
                Index(main, "Exported", "M4");
                string trackingNumber = Record(main);
                Select(main, trackingNumber);
                Call(Listed(main, trackingNumber), "saveFinalPictureBox_Click", null, null);
                WaitFor(() => Listed(main, trackingNumber) != null && Listed(main, trackingNumber).IsSaved);

                using (AnswerDialogs(form =>
                {
                    ComboBox fileName = form.Controls.OfType<ComboBox>().FirstOrDefault(box => box.Text == "Recordings.csv");
                    if (fileName == null) { return; }
                    fileName.Text = exported;
                    form.Controls.OfType<Button>().First(button => button.Text.Contains("Save")).PerformClick();
                }))
                {
                    Call(main, "radMenuItemExport_Click", null, null);
                }
                string[] lines = File.ReadAllLines(exported);
                Assert.StartsWith("TrackNo,", lines[0]);
                Assert.Contains(lines, line => line.StartsWith(trackingNumber + ","));
            });
        }
    }

    /// <summary>Issue 13: Send Logs (its own collection, run last: a failed upload leaves the settings file open under Mono).</summary>
    public class UploadTests
    {
        [Fact]
        public void SendLogsUploadsTheDiagnosticsLog()
        {
            Sta(() =>
            {
                Settings();
                string uploaded = Path.Combine(DataFolder, "uploads", "diagnostics.txt");
                File.Delete(uploaded);
                TraceVoiceMain main = Start("asmith", "a long enough pass phrase");
                using (AnswerDialogs())
                {
                    Get<RadMenuItem>(main, "radMenuItemSendLogs").PerformClick();
                    WaitFor(() => File.Exists(uploaded));
                }
                Assert.Contains("Trace diagnostic logs successfully sent to server", string.Join(";", Messages));
            });
        }
    }
}
