using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net.Sockets;
using System.Threading;
using System.Xml;
using LandaRen.TraceVoice.Lib;
using LandaRen.TraceVoice.Lib.ServiceObjects;
using LandaRen.TraceVoice.Lib.Utilities;
using Xunit;

// Logging's switch and file path are static: the tests run one at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace LandaRen.TraceVoice.Lib.Tests
{
    public class LibTests : IDisposable
    {
        private readonly string tempDir = Path.Combine(Path.GetTempPath(), "tvlib-" + Guid.NewGuid().ToString("N"));

        public LibTests()
        {
            Directory.CreateDirectory(tempDir);
        }

        public void Dispose()
        {
            Directory.Delete(tempDir, true);
        }

        [Fact]
        public void SettingsManager_SavesAndReadsSettingsOfBothEnums()
        {
            string path = Path.Combine(tempDir, "ApplicationSettings.xml");
            var settings = new SettingsManager(path);
            settings.SaveSetting(UserSettingsEnum.RecordingReminderSeconds.ToString(), 45);
            settings.SaveSetting(ApplicationSettingsEnum.ProxyServerName.ToString(), "proxy.local:8080");

            var reread = new SettingsManager(path);
            Assert.Equal(45, reread.GetSetting(UserSettingsEnum.RecordingReminderSeconds.ToString(), 60));
            Assert.Equal("proxy.local:8080", reread.GetSetting(ApplicationSettingsEnum.ProxyServerName.ToString(), string.Empty));
            Assert.Equal(15, reread.GetSetting(UserSettingsEnum.AutoRecordSecondsToStart.ToString(), 15));

            var xml = new XmlDocument();
            xml.Load(path);
            Assert.Equal("45", xml.SelectSingleNode("settings/RecordingReminderSeconds").InnerText);
        }

        [Fact]
        public void UserManager_LaysOutTheUsersFolders()
        {
            string userID = "test-" + Guid.NewGuid().ToString("N");
            try
            {
                DirectoryInfo working = UserManager.GetUserWorkingFolder(userID);
                DirectoryInfo archive = UserManager.GetUserArchiveFolder(userID);
                string root = Path.Combine(UserManager.UserDirectory.FullName, userID);

                Assert.True(Directory.Exists(working.FullName));
                Assert.True(Directory.Exists(archive.FullName));
                Assert.Equal(Path.Combine(root, "Working"), working.FullName);
                Assert.Equal(Path.Combine(root, "Archive"), archive.FullName);
                Assert.Equal(Path.Combine(root, "UserSettings.xml"), UserManager.GetUserSettingsFileName(userID).FullName);
            }
            finally
            {
                Directory.Delete(Path.Combine(UserManager.UserDirectory.FullName, userID), true);
            }
        }

        [Fact]
        public void UserManager_ListsOnlyTheServersOwnTransactionAndDataFiles()
        {
            string userID = "test-" + Guid.NewGuid().ToString("N");
            try
            {
                DirectoryInfo working = UserManager.GetUserWorkingFolder(userID);
                foreach (string name in new[] { "1001_3.enc", "1001_3_data.enc", "1003_5.enc", "1003_5_data.enc", "1004_13.enc", "1004_13_data.enc" })
                {
                    File.WriteAllText(Path.Combine(working.FullName, name), name);
                }

                Assert.Equal(new[] { "1001_3.enc" }, UserManager.GetUserWorkingEncryptedTransactionFiles(userID, 3).Select(file => file.Name));
                Assert.Equal(new[] { "1001_3_data.enc" }, UserManager.GetUserWorkingEncryptedDataFiles(userID, 3).Select(file => file.Name));
            }
            finally
            {
                Directory.Delete(Path.Combine(UserManager.UserDirectory.FullName, userID), true);
            }
        }

        [Fact]
        public void Logging_WritesTheDiagnosticsFileOnlyWhenEnabled()
        {
            string logPath = Path.Combine(tempDir, "diagnostics.txt");
            new Logging(logPath);
            bool wasEnabled = Logging.DiagnosticsEnabled;
            try
            {
                Logging.DiagnosticsEnabled = false;
                Logging.AddToDiagnosticLog("not written");
                Assert.False(File.Exists(logPath));

                Logging.DiagnosticsEnabled = true;
                Logging.AddToDiagnosticLog("written");
                Assert.EndsWith("\twritten", File.ReadAllText(logPath).TrimEnd());
            }
            finally
            {
                Logging.DiagnosticsEnabled = wasEnabled;
            }
        }

        [Fact]
        public void Encryption_StringRoundTrip()
        {
            string cipher = Encryption.EncryptString("proxy p@ss");
            Assert.NotEqual("proxy p@ss", cipher);
            Assert.Equal("proxy p@ss", Encryption.DecryptString(cipher));
        }

        [Fact]
        public void Encryption_SerializedObjectSurvivesEncryptBytesAndDecrypt()
        {
            var data = new RecordingData { TrackNo = "1001", ServerID = 3 };
            byte[] cipher = Encryption.EncryptBytes(Encryption.SerializeObject(data));

            var back = (RecordingData)Encryption.DeserializeObject(Encryption.Decrypt(cipher));
            Assert.Equal("1001", back.TrackNo);
            Assert.Equal(3, back.ServerID);
        }

        [Fact]
        public void Encryption_FileRoundTripReplacesLongerFiles()
        {
            string recording = Path.Combine(tempDir, "1001_3.wma");
            string encrypted = Path.Combine(tempDir, "1001_3.enc");
            string decrypted = Path.Combine(tempDir, "1001_3_back.wma");
            File.WriteAllText(recording, "short recording");
            File.WriteAllText(encrypted, new string('x', 1000));
            File.WriteAllText(decrypted, new string('y', 1000));

            Encryption.EncryptFile(recording, encrypted);
            Encryption.DecryptFile(encrypted, decrypted);
            Assert.Equal("short recording", File.ReadAllText(decrypted));
        }

        [Fact]
        public void FTPHelper_UploadsAFileToTheFtpServer()
        {
            // An FTP server on 127.0.0.1:2121 (Debian's python3-pyftpdlib), serving tempDir to one user.
            string root = Path.Combine(tempDir, "ftproot");
            Directory.CreateDirectory(Path.Combine(root, "PCCall"));
            string file = Path.Combine(tempDir, "1001_3.enc");
            File.WriteAllText(file, "recording");

            using (Process server = Process.Start(new ProcessStartInfo("/usr/bin/python3",
                "-m pyftpdlib -i 127.0.0.1 -p 2121 -w -u tvuser -P tvpass -d \"" + root + "\"") { UseShellExecute = false, RedirectStandardError = true }))
            {
                server.ErrorDataReceived += (s, e) => { };
                server.BeginErrorReadLine();
                try
                {
                    WaitForPort(2121);
                    FTPHelper.FTPFile(file, "127.0.0.1", "tvuser", "tvpass", 2121);
                    Assert.Equal("recording", File.ReadAllText(Path.Combine(root, "PCCall", "1001_3.enc")));
                }
                finally
                {
                    server.Kill();
                    server.WaitForExit();
                }
            }
        }

        private static void WaitForPort(int port)
        {
            for (int i = 0; i < 100; i++)
            {
                try
                {
                    using (var client = new TcpClient("127.0.0.1", port)) return;
                }
                catch (SocketException)
                {
                    Thread.Sleep(100);
                }
            }
            throw new TimeoutException("FTP server did not start on port " + port);
        }
    }
}
