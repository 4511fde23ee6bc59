using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.ExceptionServices;
using System.Threading;
using System.Windows.Forms;
using System.Xml.Linq;
using LandaRen.TraceVoice.Lib;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]
[assembly: TestCollectionOrderer("MelmeTia.Tests.ByName", "MelmeTia.Tests")]

namespace MelmeTia.Tests
{
    /// <summary>Runs the test collections in the order of their names (the pipe test needs the process's first main window).</summary>
    public class ByName : ITestCollectionOrderer
    {
        public IEnumerable<Xunit.Abstractions.ITestCollection> OrderTestCollections(IEnumerable<Xunit.Abstractions.ITestCollection> collections)
        {
            return collections.OrderBy(c => c.DisplayName, StringComparer.Ordinal);
        }
    }

    /// <summary>
    /// Drives 010's windows on an STA thread against the TraceService stand-in (TRACESERVICE_URL, default port 8091;
    /// its data folder TRACESERVICE_DATA, default stubs/TraceService/site/App_Data; a copy of that when the tests start it).
    /// </summary>
    internal static class Ui
    {
        public static readonly string Url = Environment.GetEnvironmentVariable("TRACESERVICE_URL") ?? "http://127.0.0.1:8091/TraceService.asmx";
        public static readonly string DataFolder = Environment.GetEnvironmentVariable("TRACESERVICE_DATA")
            ?? Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../stubs/TraceService/site/App_Data"));
        public static readonly List<string> Messages = new List<string>();
        /// <summary>Called with the text of each message box before it is answered (reset by Settings).</summary>
        public static Action<string> OnMessage;
        private const BindingFlags All = BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.Static;

        static Ui()
        {
            // Without a server named in TRACESERVICE_URL, the stand-in (and its FTP host) runs for this test run,
            // over a copy of its data folder.
            if (Environment.GetEnvironmentVariable("TRACESERVICE_URL") == null)
            {
                string stub = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../stubs/TraceService"));
                string shippedData = DataFolder;
                DataFolder = Path.Combine(Path.GetTempPath(), "tracevoice-tests-" + Process.GetCurrentProcess().Id);
                Directory.CreateDirectory(DataFolder);
                foreach (string file in Directory.GetFiles(shippedData)) { File.Copy(file, Path.Combine(DataFolder, Path.GetFileName(file))); }
                Process.Start(new ProcessStartInfo("bash", "\"" + Path.Combine(stub, "start.sh") + "\" \"" + DataFolder + "\"") { UseShellExecute = false, RedirectStandardOutput = true }).WaitForExit();
                AppDomain.CurrentDomain.DomainUnload += (sender, e) =>
                    Process.Start(new ProcessStartInfo("bash", "\"" + Path.Combine(stub, "stop.sh") + "\"") { UseShellExecute = false }).WaitForExit();
            }

            // On a first start the program copies disclaimer.wav from beside the running exe, here the test runner.
            string shipped = Path.Combine(Application.StartupPath, "disclaimer.wav");
            if (!File.Exists(shipped)) { File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "disclaimer.wav"), shipped); }

            // Under Mono the first web-service proxy puts System.Web's configuration in place of the test domain's
            // .config (the program finds its own exe config either way): the test domain's is put back.
            FieldInfo configSystem = typeof(System.Configuration.ConfigurationManager).GetField("configSystem", BindingFlags.NonPublic | BindingFlags.Static);
            object clientSystem = configSystem.GetValue(null);
            new localhost.TraceService().Dispose();
            configSystem.SetValue(null, clientSystem);
        }

        /// <summary>A fresh ApplicationSettings.xml pointing at the stand-in, with the given name/value pairs.</summary>
        public static void Settings(params object[] nameValues)
        {
            Messages.Clear();
            OnMessage = null;
            var settings = new XElement("settings", new XElement("LEGACY_SETTINGS_IMPORTED", 1), new XElement("LocalWebServiceUrl", Url));
            for (int i = 0; i < nameValues.Length; i += 2)
            {
                settings.Add(new XElement(nameValues[i].ToString(), nameValues[i + 1]));
            }
            File.WriteAllText(SettingsManager.AppSettingsPath, settings.ToString());
        }

        public static string Setting(object name)
        {
            return new SettingsManager(SettingsManager.AppSettingsPath).GetSetting(name.ToString(), string.Empty);
        }

        private static readonly System.Collections.Concurrent.BlockingCollection<Action> work = new System.Collections.Concurrent.BlockingCollection<Action>();
        private static Thread uiThread;

        /// <summary>
        /// Runs the test on the one UI thread of the test run: Mono's WinForms posts every SynchronizationContext
        /// callback (BackgroundWorker completions, the pipe's requests) to the first UI thread it saw.
        /// </summary>
        public static void Sta(Action body)
        {
            if (uiThread == null)
            {
                uiThread = new Thread(() =>
                {
                    Application.ThreadException += (sender, e) => Messages.Add("exception: " + e.Exception);
                    foreach (Action action in work.GetConsumingEnumerable()) { action(); }
                }) { IsBackground = true };
                uiThread.SetApartmentState(ApartmentState.STA);
                uiThread.Start();
            }
            Exception error = null;
            var done = new ManualResetEventSlim();
            work.Add(() =>
            {
                try
                {
                    using (AnswerDialogs())
                    {
                        body();
                    }
                }
                catch (Exception ex) { error = ex; }
                finally
                {
                    foreach (Form form in Application.OpenForms.Cast<Form>().ToList()) { form.Dispose(); }
                    done.Set();
                }
            });
            Assert.True(done.Wait(90000), "test timed out");
            if (error != null) { ExceptionDispatchInfo.Capture(error).Throw(); }
        }

        public static void Pump(int milliseconds)
        {
            var clock = Stopwatch.StartNew();
            while (clock.ElapsedMilliseconds < milliseconds) { Application.DoEvents(); Thread.Sleep(10); }
        }

        public static void WaitFor(Func<bool> condition, int milliseconds = 20000)
        {
            var clock = Stopwatch.StartNew();
            while (!condition())
            {
                Assert.True(clock.ElapsedMilliseconds < milliseconds, "condition not met in time; messages: " + string.Join("; ", Messages));
                Application.DoEvents();
                Thread.Sleep(20);
            }
        }

        public static T Get<T>(object target, string name)
        {
            FieldInfo field = target.GetType().GetField(name, All);
            return field != null ? (T)field.GetValue(target) : (T)target.GetType().GetProperty(name, All).GetValue(target);
        }

        public static object Call(object target, string method, params object[] args)
        {
            return target.GetType().GetMethod(method, All).Invoke(target, args);
        }

        public static T Find<T>(Control root, string name) where T : Control
        {
            return (T)root.Controls.Find(name, true)[0];
        }

        /// <summary>Answers every message box (Yes, else OK) and keeps its text in Messages (OnMessage sees it first); other forms go to the handler.</summary>
        public static System.Windows.Forms.Timer AnswerDialogs(Action<Form> other = null)
        {
            var timer = new System.Windows.Forms.Timer { Interval = 100 };
            timer.Tick += (sender, e) =>
            {
                foreach (Form form in Application.OpenForms.Cast<Form>().Where(f => f.Visible).ToList())
                {
                    if (form.GetType().Name == "MessageBoxForm" && other == null)
                    {
                        Messages.Add(string.Join("|", form.GetType().GetFields(All).Where(f => f.FieldType == typeof(string)).Select(f => f.GetValue(form))));
                        OnMessage?.Invoke(Messages.Last());
                        List<Button> buttons = form.Controls.OfType<Button>().ToList();
                        (buttons.FirstOrDefault(b => b.Text.Replace("&", "") == "Yes") ?? buttons.First()).PerformClick();
                    }
                    else if (other != null && form.GetType().Name != "MessageBoxForm")
                    {
                        other(form);
                    }
                }
            };
            timer.Start();
            return timer;
        }

        /// <summary>Opens the main window as Program.Main does and logs in through the Login form.</summary>
        public static TraceVoiceMain Start(string user, string passphrase, Action<TraceVoiceMain> beforeShow = null, bool clean = true)
        {
            foreach (FileInfo file in UserManager.GetUserWorkingFolder(user).GetFiles().Where(f => clean)) { file.Delete(); }
            typeof(TraceVoiceMain).GetField("splashForm", All).SetValue(null, null);
            var main = new TraceVoiceMain();
            beforeShow?.Invoke(main);
            var timer = new System.Windows.Forms.Timer { Interval = 100 };
            timer.Tick += (sender, e) =>
            {
                Login login = Application.OpenForms.OfType<Login>().FirstOrDefault(f => f.Visible);
                if (login == null) { return; }
                timer.Stop();
                Find<TextBox>(login, "userIDTextBox").Text = user;
                Find<TextBox>(login, "passphraseTextBox").Text = passphrase;
                Find<Button>(login, "loginButton").PerformClick();
            };
            timer.Start();
            using (AnswerDialogs())
            {
                main.Show();
                WaitFor(() => main.IsLoggedIn || Messages.Count > 0);
            }
            Assert.True(main.IsLoggedIn, string.Join("; ", Messages));
            Pump(700);
            return main;
        }

        public static Controls.RecordingInfoControl Listed(TraceVoiceMain main, string trackingNumber)
        {
            return main.recordingInfoControlsCollection.ToArray().FirstOrDefault(c => c.TrackingNumber == trackingNumber && c.Parent != null);
        }

        /// <summary>Selects the listed recording as a click on its tracking number does, and waits for its data.</summary>
        public static void Select(TraceVoiceMain main, string trackingNumber)
        {
            Call(Listed(main, trackingNumber), "trackingNumberLink_LinkClicked", null, null);
            WaitFor(() => main.indexControl.CurrentRecordingData != null && main.indexControl.CurrentRecordingData.TrackNo == trackingNumber);
        }

        public static void Index(TraceVoiceMain main, string lastName, string mrn)
        {
            Find<Control>(main.indexControl, "patientLastNameTextBox").Text = lastName;
            Find<Control>(main.indexControl, "medicalRecordNumberTextBox").Text = mrn;
        }

        /// <summary>Records about three seconds through the Rec button and stops; answers the tracking number.</summary>
        public static string Record(TraceVoiceMain main, int milliseconds = 3000)
        {
            Find<Button>(main.recordingControl, "recordButton").PerformClick();
            string trackingNumber = main.recordingControl.TrackingNumber;
            Pump(milliseconds);
            Find<Button>(main.recordingControl, "recordButton").PerformClick();
            WaitFor(() => Listed(main, trackingNumber) != null);
            return trackingNumber;
        }
    }
}
