/*
 * Runs the main window of a voice-recording client. After a modal login it loads server info,
 * indexing field definitions and the user's stored recordings, then swaps child controls in two
 * panels: the top one holds the recorder or the player, and the bottom one shows indexing,
 * loading, search or notification views. Each recording is kept in the user's working folder as an
 * encrypted audio file and an encrypted serialized RecordingData file, keyed by tracking number
 * and server ID. Background workers fill the shared recording lists, and their completion handlers
 * rebuild the list panel on the UI thread. A named pipe and a polled patient load file both start
 * an MRN search.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Configuration;
using System.Data;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Runtime.Serialization.Formatters.Binary;
using System.Security.Cryptography;
using System.Windows.Forms;
using Telerik.WinControls;
using Telerik.WinControls.UI;
using LandaRen.Core.Flags.DataAccess;
using LandaRen.Core.Servers;
using LandaRen.Core.Utilities;
using LandaRen.TraceVoice.Lib;
using LandaRen.TraceVoice.Lib.ServiceObjects;
using LandaRen.TraceVoice.Lib.Utilities;
using MelmeTia.Controls;
using MelmeTia.localhost;
using MelmeTia.Recordings;
using ViewMode = LandaRen.TraceVoice.Lib.ViewMode;
using SmartDateTimePicker = RenbeTra.SmartFieldPackEditor.DateTimePack.DateTimePicker;
using FieldPackEditor = RenbeTra.SmartFieldPackEditor.FieldPackEditor;
using RecordingData = MelmeTia.localhost.RecordingData;
using StandardFields = MelmeTia.localhost.StandardFields;
using StandardField = MelmeTia.localhost.StandardField;
using CustomFields = MelmeTia.localhost.CustomFields;
using CustomField = MelmeTia.localhost.CustomField;
using Encryption = LandaRen.TraceVoice.Lib.Utilities.Encryption;

namespace MelmeTia
{
    public partial class TraceVoiceMain : RadForm
    {
        /// <summary>
        /// Windows message sent to a window that is clicked while inactive; WndProc uses it to take
        /// focus on that click.
        /// </summary>
        private const int WM_MOUSEACTIVATE = 0x21;

        /// <summary>
        /// Splash thread, created only when not running on Mono. It is a background STA thread, so
        /// it can host a form and won't keep the process alive.
        /// </summary>
        private static System.Threading.Thread splashThread;
        /// <summary>
        /// Shared by the three splash methods; the thread that last assigned it owns its window.
        /// </summary>
        private static SplashForm splashForm;
        /// <summary>
        /// Null until Load calls PrepareRecordingAndPlaybackControl; the handlers below that use it
        /// assume Load got that far.
        /// </summary>
        public RecordingControl recordingControl;
        private PlaybackControl playbackControl;
        /// <summary>
        /// Per-user cache of standard field definitions, set in Load from the user ID.
        /// LoadIndexingControls writes it after each successful web service call and reads it back
        /// when the call throws, so the form can still load offline once an online load has
        /// succeeded.
        /// </summary>
        public string standardFieldsCacheFile;
        /// <summary>
        /// Same as standardFieldsCacheFile, for the custom field definitions keyed by user.
        /// </summary>
        public string customFieldsCacheFile;
        /// <summary>
        /// Background of the row being edited, and of the indexing panel while a recording is
        /// selected; ClearAll resets both.
        /// </summary>
        public Color selectedBackgroundColor;
        /// <summary>
        /// Row background for recordings not yet saved to the server, including offline ones;
        /// RefreshRecordingsListFromCollection tints odd-indexed unsaved rows yellow instead.
        /// </summary>
        public Color unsavedBackgroundColor;
        /// <summary>
        /// Row background for recordings saved to the server; ClearAll also uses it as the indexing
        /// panel's idle background.
        /// </summary>
        public Color savedBackgroundColor;
        private FormUser formUserObj;
        private LinkLabel notificationLinkLabel;
        /// <summary>
        /// Status texts shown on each row: saved, not saved, or editing while the row is selected.
        /// </summary>
        public const string SAVED_STATUS_TEXT = "Saved";
        public const string NOT_SAVED_STATUS_TEXT = "Not Saved";
        public const string EDITING_STATUS_TEXT = "Editing";
        /// <summary>
        /// True while the device-unplugged alert is open. The modal MessageBox keeps pumping
        /// messages, so the poll timer keeps ticking; this flag stops those ticks from opening more
        /// alerts.
        /// </summary>
        public bool isShowingDeviceAlertValue;
        /// <summary>
        /// Created in InitializeSettings only when the TV-AutoRecord flag is on and the phone
        /// device was connected at startup; otherwise it stays null.
        /// </summary>
        public System.Windows.Forms.Timer autoRecordDevicePollTimer;
        /// <summary>
        /// Created in InitializeSettings only when the TV-CustomUrlIntegrationOn flag is on; it
        /// polls for the patient load file.
        /// </summary>
        public System.Windows.Forms.Timer patientLoadFilePollTimer;
        /// <summary>
        /// Static gate for patient load file polling. The tick sets it before reading the file and
        /// AutoSearch clears it at the end, so no other tick starts a second search in between.
        /// </summary>
        public static bool isAutoSearching;
        private IContainer components;
        private Telerik.WinControls.Themes.Office2010SilverTheme office2010Theme1;
        private RadPanel radPanel1;
        private RadMenuItem traceVoiceSettingsMenuItem;
        private RadMenuItem recordingSourceSelectionMenuItem;
        private RadMenuItem setAudioOutputMenuItem;
        private RadMenuItem miniModeMenuItem;
        private RadMenuItem indexingModeMenuItem;
        private RadMenuItem fullModeMenuItem;
        private RadDropDownMenu radMenu1;
        private RadMenuItem radMenuItem1;
        private RadMenuItem toolsMenuItem;
        private RadMenuItem viewModeMenuItem;
        private RadMenuItem tellUsMenuItem;
        private RadMenuItem radMenuItemFile;
        private RadMenuItem radMenuItemTools;
        private RadMenuItem radMenuItemView;
        private RadMenuItem radMenuItemViewMini;
        private RadMenuItem radMenuItemViewIndexing;
        private RadMenuItem radMenuItemViewFull;
        private RadMenuItem radMenuItemSettings;
        private LinkLabel searchLinkLabel;
        private ToolTip traceVoiceToolTip;
        private Panel bottomControlsPanel;
        private Panel topControlsPanel;
        private Panel rightPanel;
        private Label trackingNumberLabel;
        private RadMenuItem radMenuItemExit;
        private StackPanel stackPanelRecordings;
        private RadMenuItem radMenuItemAbout;
        private RadMenuItem radMenuItemSaveAll;
        private AudioSoundEditor.AudioSoundEditor audioSoundEditor1;
        private RadMenuItem radMenuItemRecordingSourceList;
        private RadMenuItem radMenuItemPhone;
        private RadMenuItem radMenuItemMicrophone;
        private RadMenuSeparatorItem radMenuSeparatorItem1;
        private RadMenuSeparatorItem radMenuSeparatorItem2;
        private RadMenuItem radMenuToolsReset;
        private LinkLabel removeIndexedPatient;
        private RadMenu radMenu2;
        private RadMenuItem radMenuItemSendLogs;
        private RadMenuItem radMenuItemViewHelp;
        private RadMenuSeparatorItem radMenuSeparatorItem3;
        private RadMenuItem radMenuItemAboutNew;
        private RadMenuSeparatorItem radMenuSeparatorItem4;
        private RadMenuItem radMenuItemTellUsNew;
        private RadMenu.RadMenuRootElement object_5302d3f6_0e4b_43ea_afb6_8f623cdd46f4;
        private PictureBox linePictureBox;

        /// <summary>
        /// Raised by autoRecordDevicePollTimer_Tick after the unplugged alert is dismissed. Load
        /// subscribes its handler before calling InitializeSettings, which creates that timer, so a
        /// handler is attached before any tick can raise the event.
        /// </summary>
        public event deviceReconnectedEventHandler deviceReconnected;

        public delegate void deviceReconnectedEventHandler(object sender, EventArgs e);

        /// <summary>
        /// MRN to search for once Load finishes; Load runs the search and sets it back to null.
        /// AutoSearch also clears it.
        /// </summary>
        public string MRNSet { get; set; }

        public LinkLabel NotificationLink
        {
            get { return notificationLinkLabel; }
        }

        /// <summary>
        /// Created on first read. Load hands this same object to the Login dialog, so whatever the
        /// login fills in (user, flags, authentication state) is what the rest of the form reads.
        /// </summary>
        public FormUser FormUserObj
        {
            get
            {
                if (formUserObj == null)
                {
                    formUserObj = new FormUser();
                }
                return formUserObj;
            }
            set { formUserObj = value; }
        }

        public string HostedWebServiceUrl { get; set; }

        public string LocalWebServiceUrl { get; set; }

        public string[] NotificationsMasterList { get; set; }

        /// <summary>
        /// Set only through SetTrackingNumber. An empty value means no recording is selected, and
        /// QuickSaveToFile does nothing then; the save, notification and server-link handlers all
        /// key their files on it.
        /// </summary>
        public string CurrentTrackingNumber { get; set; }

        /// <summary>
        /// Written by loadRecordingDataWorker_DoWork on a worker thread and read by its completion
        /// handler on the UI thread to fill the notifications and the indexing form.
        /// </summary>
        public RecordingData CurrentRecordingData { get; set; }

        /// <summary>
        /// Transaction type passed to the recent-recordings web call used by Export; the
        /// constructor sets "AV".
        /// </summary>
        public string TransactionType { get; set; }

        /// <summary>
        /// Durations are "hh:mm:ss" strings. RecordingCompleted sets both, summing them with the
        /// earlier values when appending. Playback's SoundLoaded overwrites the one without pauses,
        /// and QuickSaveToFile and SaveSelected store them in the data file.
        /// </summary>
        public string RecordingDurationWithoutPauses { get; set; }

        public string RecordingDurationWithPauses { get; set; }

        /// <summary>
        /// Row count requested by the Export menu's recent-recordings call; the constructor sets
        /// 50.
        /// </summary>
        public int NumberOfItemsToFetch { get; set; }

        /// <summary>
        /// Set by the indexing control's NameChanged event. recordingInfoControl_QuickSave uses it
        /// to rebuild the list so the row shows the new name, then clears it.
        /// </summary>
        public bool PatientNameChanged { get; set; }

        /// <summary>
        /// Append state read by the audio editor's SoundLoadingDone and SoundExportDone handlers.
        /// The first path is the recording being extended and receives the export; the second is
        /// the newly recorded part, deleted once it has loaded.
        /// </summary>
        public string AppendFirstFilePath { get; set; }

        public string AppendSecondFilePath { get; set; }

        /// <summary>
        /// Two-step flag pair for the append sequence. Step 1 true means the next SoundLoadingDone
        /// loads the second file; step 2 true means the next one exports the merged sound.
        /// SoundLoadingDone clears both once the export call returns.
        /// </summary>
        public bool IsAppendingLoadingStep1Value { get; set; }

        public bool IsAppendingLoadingStep2Value { get; set; }

        public string SoundExportFilePath { get; set; }

        /// <summary>
        /// Shows the delete icon on the selected row. InitializeSettings makes it true when there
        /// is no flag table at all, or when the TV-CanDeleteRecordings flag is true; otherwise it
        /// stays false.
        /// </summary>
        public bool CanDeleteRecordings { get; set; }

        public int PauseTimeoutSeconds { get; set; }

        /// <summary>
        /// Read from the settings file on every access, with False as the default;
        /// InitializeSettings rewrites the value from the TV-AutoRecord flag at each login.
        /// </summary>
        public bool AutoRecordEnabled
        {
            get
            {
                return new SettingsManager(SettingsManager.AppSettingsPath).GetSetting(UserSettingsEnum.AutoRecordMode.ToString(), "False").ToBool();
            }
        }

        /// <summary>
        /// Same pattern for TV-AutoRecordAutoSave. When both this and auto-record are on, finished
        /// recordings are saved without user action.
        /// </summary>
        public bool AutoRecordAutoSaveEnabled
        {
            get
            {
                return new SettingsManager(SettingsManager.AppSettingsPath).GetSetting(UserSettingsEnum.AutoRecordAutoSave.ToString(), "False").ToBool();
            }
        }

        /// <summary>
        /// Set only at the end of a successful Load. FormClosing blocks closing in auto-record mode
        /// only when this is true, so a failed start can still close.
        /// </summary>
        public bool IsLoggedIn { get; set; }

        /// <summary>
        /// Same pattern for TV-AutoRecordAllowClose. When true, FormClosing lets the user close
        /// while auto-record is on.
        /// </summary>
        public bool AutoRecordAllowCloseEnabled
        {
            get
            {
                return new SettingsManager(SettingsManager.AppSettingsPath).GetSetting(UserSettingsEnum.AutoRecordAllowClose.ToString(), "False").ToBool();
            }
        }

        private Login loginForm = new Login();
        /// <summary>
        /// Child views created once with the form and swapped in and out of bottomControlsPanel;
        /// they are reused rather than recreated each time.
        /// </summary>
        public IndexingControl indexControl = new IndexingControl();
        public LoadingDisplayControl loadingControl = new LoadingDisplayControl();
        private SearchResultsControl searchResultsControl = new SearchResultsControl();
        private NotificationControl notificationControl = new NotificationControl();
        /// <summary>
        /// One entry per data file found by LoadRecordings, holding the track number and status.
        /// ClearAll looks statuses up here by track number, and ProcessStrandedFiles uses the list
        /// to tell known files from stray ones.
        /// </summary>
        public List<RecordingInfo> recordings = new List<RecordingInfo>();
        /// <summary>
        /// Row controls built by LoadRecordings, in the same order as the sorted data files;
        /// RefreshRecordingsListFromCollection moves them into the stack panel.
        /// </summary>
        public List<RecordingInfoControl> recordingInfoControlsCollection = new List<RecordingInfoControl>();

        /// <summary>
        /// Any exception here is logged and shown but not rethrown, so the form is still returned
        /// to the caller.
        /// </summary>
        public TraceVoiceMain()
        {
            try
            {
                Utility.AddToDiagnosticsLog("Inside TraceVoiceMain ENHANCED F2F Constructor Trace Voice VERSION 2:" + Application.ProductVersion);
                InitializeComponent();

                // Each string received on the pipe is treated as an MRN and passed to AutoSearch,
                // which gives another process a way to open a patient search in this window.
                NamedPipe<string> pipe = new NamedPipe<string>(NamedPipe<string>.NameTypes.PipeType1);
                pipe.OnRequest += new NamedPipe<string>.Request(namedPipeString_OnRequest);
                pipe.Start();

                BackColor = Utility.TraceGray4;
                topControlsPanel.BackColor = Utility.TraceGray4;
                radPanel1.BackColor = Utility.TraceGray4;
                removeIndexedPatient.LinkColor = Utility.TraceBlue;
                searchLinkLabel.LinkColor = Utility.TraceBlue;
                notificationLinkLabel.LinkColor = Utility.TraceBlue;
                linePictureBox.BackColor = Utility.TraceYellow;

                // Defaults: "AV" transactions and 50 rows for Export, plus the three row colours
                // used by the list and by ClearAll.
                TransactionType = "AV";
                NumberOfItemsToFetch = 50;
                selectedBackgroundColor = Color.FromArgb(254, 255, 244);
                unsavedBackgroundColor = Color.White;
                savedBackgroundColor = Utility.TraceBlueBright3;
                Utility.AddToDiagnosticsLog("Finished TraceVoiceMain Constructor");
            }
            catch (Exception ex)
            {
                Utility.AddToDiagnosticsLog("Error Inside TraceVoiceMain:" + ex.ToString());
                MessageBox.Show("An error occurred:" + ex.Message);
            }
        }

        /// <summary>
        /// Pipe callback. The received string goes to AutoSearch untrimmed, and AutoSearch trims
        /// it.
        /// </summary>
        private void namedPipeString_OnRequest(string mrn)
        {
            AutoSearch(mrn);
        }

        /// <summary>
        /// Wires the child views' events. NameChanged marks the list for refresh, both
        /// IndexViewSwitch events and NotificationsSelected return to the indexing view, and
        /// PatientSelected locks in the chosen patient.
        /// </summary>
        private void TraceVoiceMain_Initialized(object sender, EventArgs e)
        {
            indexControl.NameChanged += new EventHandler(indexControl_NameChanged);
            searchResultsControl.IndexViewSwitch += new EventHandler(IndexViewSwitch);
            notificationControl.IndexViewSwitch += new EventHandler(IndexViewSwitch);
            notificationControl.NotificationsSelected += new EventHandler(NotificationsSelected);
            searchResultsControl.PatientSelected += new SearchResultsControl.PatientSelectedEventHandler(searchResultsControl_PatientSelected);
        }

        /// <summary>
        /// When the window is clicked while it lacks focus, it takes focus before the base
        /// procedure handles the click, so keyboard input goes to the form after a single click.
        /// </summary>
        protected override void WndProc(ref Message m)
        {
            if (m.Msg == WM_MOUSEACTIVATE && CanFocus && !Focused)
            {
                Focus();
            }
            base.WndProc(ref m);
        }

        /// <summary>
        /// The title is the bracketed recording source, the application name and the user's full
        /// name. It needs FormUserObj.CurrentUser, and both callers run only after login.
        /// </summary>
        private void SetFormTitle(string status)
        {
            Text = GetCurrentRecordingSourceForTitle(status) + " " + Utility.APPLICATION_NAME + " - " + FormUserObj.CurrentUser.FullName;
        }

        /// <summary>
        /// Starts from Microphone, switches to Phone when the phone item is checked and enabled,
        /// then goes back to Microphone if the audio utility fell back to input device zero. For
        /// example, a checked and enabled phone item combined with that fallback still gives
        /// "[Microphone]". An exception keeps whichever value was last assigned, so the brackets
        /// are never empty.
        /// </summary>
        private string GetCurrentRecordingSourceForTitle(string status)
        {
            string source = "";
            try
            {
                source = "Microphone";
                if (radMenuItemPhone.IsChecked && radMenuItemPhone.Enabled)
                {
                    source = "Phone";
                }
                if (recordingControl != null && recordingControl.AudioUtility.DefaultedToInputDeviceZero)
                {
                    source = "Microphone";
                }
            }
            catch
            {
            }
            source = "[" + source + "]";
            return source;
        }

        /// <summary>
        /// Startup order matters: login comes first, then the caches and controls, then server
        /// info, because the recordings load needs CurrentServer and the caches and indexing calls
        /// need CurrentUser. Any exception ends the application. The finally closes the splash on
        /// every path, including the early exit after a failed login, when no splash exists yet.
        /// </summary>
        private void TraceVoiceMain_Load(object sender, EventArgs e)
        {
            Utility.AddToDiagnosticsLog("Inside TraceVoiceMain_Load");
            try
            {
                Utility.AddToDiagnosticsLog("Inside TraceVoiceMain_Load UsersDirectory [" + Utility.UsersDirectory.FullName + "]");
                Utility.AddToDiagnosticsLog("Inside TraceVoiceMain_Load initiating Login form");
                // Modal: Load blocks here until the login dialog closes, and the results are
                // written into FormUserObj.
                new Login { FormUserObj = FormUserObj }.ShowDialog();
                Utility.AddToDiagnosticsLog("Inside TraceVoiceMain_Load Login form shown");

                // Ensures one view item is checked; RestoreState later replaces this with the
                // saved mode.
                if (!radMenuItemViewMini.IsChecked && !radMenuItemViewIndexing.IsChecked && !radMenuItemViewFull.IsChecked)
                {
                    radMenuItemViewFull.IsChecked = true;
                }

                // Leaves before any file or control work when the user quit the dialog or didn't
                // finish authenticating. Application.Exit closes the form, and FormClosing skips
                // cleanup because IsFullyAuthenticated is false.
                if (FormUserObj.IsExiting || FormUserObj.CurrentUser == null || !FormUserObj.IsFullyAuthenticated)
                {
                    Utility.AddToDiagnosticsLog("Inside TraceVoiceMain_Load application exiting IsExiting[" + FormUserObj.IsExiting.ToString() + "] IsFullyAuthenticated[" + FormUserObj.IsFullyAuthenticated.ToString() + "]");
                    Application.Exit();
                    return;
                }

                // Runs before GetServerInfo below. Unless Login already set CurrentServer, the ?.
                // in the file patterns yields no server ID and the pattern becomes "*_*.*".
                MigrateOldRecordings();
                // The splash appears only after a successful login and migration, and it covers
                // the slow web calls that follow.
                BeginSplashScreen();

                // Cache file names come from the user ID and must be set before
                // LoadIndexingControls, which writes or reads them.
                standardFieldsCacheFile = UserManager.GetUserStandardFieldsCacheFileName(FormUserObj.CurrentUser.UserID).FullName;
                customFieldsCacheFile = UserManager.GetUserCustomFieldsCacheFileName(FormUserObj.CurrentUser.UserID).FullName;
                // Creates the recording and playback controls that the recordings load,
                // InitializeSettings and the code below all use, so it has to come before them.
                PrepareRecordingAndPlaybackControl();
                LoadKeyboardShortcuts();
                Utility.AddToDiagnosticsLog("Inside TraceVoiceMain_Load Login success userid[" + FormUserObj.CurrentUser.UserID + "]");

                TraceService traceService = Utility.GetWebServiceInstance();
                Utility.AddToDiagnosticsLog("Inside TraceVoiceMain_Load started calling traceService.GetServerInfo");
                // The user ID is encrypted and sent; the reply is decrypted and deserialized into
                // the Server object whose ServerID names every per-recording file. A failure here
                // ends the application through the catch.
                FormUserObj.CurrentServer = (Server)Encryption.DeserializeObject(Encryption.Decrypt(traceService.GetServerInfo(Encryption.EncryptString(FormUserObj.CurrentUser.UserID))));
                Utility.AddToDiagnosticsLog("Inside TraceVoiceMain_Load finished calling traceService.GetServerInfo");

                // Starts reading the stored recordings on a worker thread while Load continues.
                // The list panel is filled later, when the worker's completion runs on the UI
                // thread.
                LoadPreviousRecordingsAsynch();
                Utility.AddToDiagnosticsLog("Inside TraceVoiceMain_Load finished calling LoadPreviousRecordingsAsynch");
                // Synchronous: fetches field definitions from the web service, falling back to the
                // caches, and shows the indexing form.
                LoadIndexingControls();
                // Stays disabled until a tracking number exists; TrackingNumberSet and selecting a
                // row enable it.
                notificationLinkLabel.Enabled = false;

                recordingControl.CurrentUser = FormUserObj.CurrentUser;
                recordingControl.CurrentServer = FormUserObj.CurrentServer;
                // The recording control loads the disclaimer when it is added, so it is in place first.
                string sourceDisclaimer = Path.Combine(Application.StartupPath, "disclaimer.wav");
                // The disclaimer is copied from the install folder only when the target is absent,
                // so a disclaimer already in the target folder is kept. If neither file exists,
                // File.Copy throws and the catch exits the application.
                string targetDisclaimer = Path.Combine(Utility.DisclaimerDirectory.FullName, "disclaimer.wav");
                if (!File.Exists(targetDisclaimer))
                {
                    File.Copy(sourceDisclaimer, targetDisclaimer);
                }
                topControlsPanel.Controls.Add(recordingControl);

                deviceReconnected += new deviceReconnectedEventHandler(TraceVoiceMain_deviceReconnected);
                recordingControl.TrackingNumberSet += new RecordingControl.TrackingNumberSetEventHandler(recordingControl_TrackingNumberSet);
                recordingControl.RecordingStateChanged += new RecordingControl.RecordingStateChangedEventHandler(recordingControl_RecordingStateChanged);

                // Runs after the recording control exists, because flag handling calls its
                // SetPauseButton, and after the event wiring above.
                InitializeSettings();
                // Initializes the audio editor used to merge appended recordings, with undo
                // enabled.
                audioSoundEditor1.InitEditor();
                audioSoundEditor1.UndoEnable(true);
                Utility.SetAutoUpdaterSettings(FormUserObj.CurrentServer.ServerID);
                // Applies the saved view mode through SetViewMode, which resizes the window and
                // saves the mode again.
                RestoreState();
                // From here on, FormClosing enforces the auto-record close rule.
                IsLoggedIn = true;

                // An MRN that arrived before login completed runs the same search as AutoSearch,
                // but without trimming and without touching isAutoSearching.
                if (!string.IsNullOrEmpty(MRNSet))
                {
                    searchResultsControl.UserID = FormUserObj.CurrentUser.UserID;
                    searchLinkLabel.Text = "< Back";
                    bottomControlsPanel.Controls.Clear();
                    searchResultsControl.DoSearchWithParams(string.Empty, string.Empty, string.Empty, MRNSet, string.Empty, string.Empty, string.Empty);
                    bottomControlsPanel.Controls.Add(searchResultsControl);
                    MRNSet = null;
                }

                // A null status leaves the title with only the source, the application name and
                // the user.
                SetFormTitle(null);
                Utility.AddToDiagnosticsLog("Finished TraceVoiceMain_Load method");
            }
            catch (Exception ex)
            {
                Utility.AddToDiagnosticsLog("ERROR Inside TraceVoiceMain_Load:" + ex.Message);
                MessageBox.Show("An error occurred:" + ex.Message);
                Application.Exit();
            }
            finally
            {
                CloseSplashScreen();
            }
        }

        /// <summary>
        /// Shows MRN search results in the bottom panel and turns the search link into "&lt; Back",
        /// so one click returns to indexing. Trim removes spaces and line breaks that a load file's
        /// text may carry. Clearing isAutoSearching last lets the poll timer accept the next file.
        /// </summary>
        private void AutoSearch(string mrn)
        {
            searchResultsControl.UserID = FormUserObj.CurrentUser.UserID;
            searchLinkLabel.Text = "< Back";
            bottomControlsPanel.Controls.Clear();
            searchResultsControl.DoSearchWithParams(string.Empty, string.Empty, string.Empty, mrn.Trim(), string.Empty, string.Empty, string.Empty);
            bottomControlsPanel.Controls.Add(searchResultsControl);
            MRNSet = null;
            isAutoSearching = false;
        }

        /// <summary>
        /// Switches the source back to the phone (a no-op while recording) and starts
        /// auto-recording again.
        /// </summary>
        public void TraceVoiceMain_deviceReconnected(object sender, EventArgs e)
        {
            ResetRecordingToPhone();
            recordingControl.StartAutoRecord();
        }

        /// <summary>
        /// Moves this server's files from the shared users directory into the user's working
        /// folder, and from the shared archive into the user's archive. It then deletes four shared
        /// cache files and archives the legacy settings folder once legacy settings are marked
        /// imported. A missing users directory skips all of it, cache deletion included. MoveTo
        /// throws when the target exists, and that exception reaches Load's catch.
        /// </summary>
        private void MigrateOldRecordings()
        {
            if (!Utility.UsersDirectory.Exists)
            {
                return;
            }

            // The pattern "*_<server ID>*.*" picks files whose name has an underscore followed by
            // the server ID; for server 7 it is "*_7*.*", which also matches "_70".
            FileInfo[] userFiles = Utility.UsersDirectory.GetFiles("*_" + FormUserObj.CurrentServer?.ServerID.ToString() + "*.*");
            DirectoryInfo workingFolder = UserManager.GetUserWorkingFolder(FormUserObj.CurrentUser.UserID);
            DirectoryInfo archiveFolder = UserManager.GetUserArchiveFolder(FormUserObj.CurrentUser.UserID);

            foreach (FileInfo userFile in userFiles)
            {
                userFile.MoveTo(Path.Combine(workingFolder.FullName, userFile.Name));
            }
            foreach (FileInfo archivedFile in Utility.ArchiveDirectory.GetFiles("*_" + FormUserObj.CurrentServer?.ServerID.ToString() + "*.*"))
            {
                archivedFile.MoveTo(Path.Combine(archiveFolder.FullName, archivedFile.Name));
            }

            // The shared cache files are deleted outright; Load uses per-user cache file names
            // instead.
            FileInfo cacheFile = new FileInfo(Path.Combine(Utility.UsersDirectory.FullName, "ServerCache.txt"));
            if (cacheFile.Exists)
            {
                cacheFile.Delete();
            }
            cacheFile = new FileInfo(Path.Combine(Utility.UsersDirectory.FullName, "StandardFieldsCache.txt"));
            if (cacheFile.Exists)
            {
                cacheFile.Delete();
            }
            cacheFile = new FileInfo(Path.Combine(Utility.UsersDirectory.FullName, "CustomFieldsCache.txt"));
            if (cacheFile.Exists)
            {
                cacheFile.Delete();
            }
            cacheFile = new FileInfo(Path.Combine(Utility.UsersDirectory.FullName, "InsuranceValuesCache.txt"));
            if (cacheFile.Exists)
            {
                cacheFile.Delete();
            }

            // Runs only when the settings file exists and its legacy-imported flag equals 1. The
            // folder is moved under the archive only if it exists and no folder of that name is
            // there yet, and any failure is ignored.
            if (File.Exists(SettingsManager.AppSettingsPath) && new SettingsManager(SettingsManager.AppSettingsPath).GetSetting(SettingsManager.LEGACY_SETTINGS_IMPORTED, 0) == 1)
            {
                try
                {
                    string legacyArchivePath = Path.Combine(Utility.ArchiveDirectory.FullName, SettingsManager.UsersDirectory.Name);
                    if (Directory.Exists(SettingsManager.UsersDirectory.FullName) && !Directory.Exists(legacyArchivePath))
                    {
                        Directory.Move(SettingsManager.UsersDirectory.FullName, legacyArchivePath);
                    }
                }
                catch
                {
                }
            }
        }

        /// <summary>
        /// Ctrl+R resets, F2 saves all, Alt+F4 exits, and Ctrl+1, Ctrl+2 and Ctrl+3 select mini,
        /// indexing and full view.
        /// </summary>
        private void LoadKeyboardShortcuts()
        {
            radMenuToolsReset.Shortcuts.Add(new RadShortcut(Keys.Control, Keys.R));
            radMenuItemSaveAll.Shortcuts.Add(new RadShortcut(Keys.None, Keys.F2));
            radMenuItemExit.Shortcuts.Add(new RadShortcut(Keys.Alt, Keys.F4));
            radMenuItemViewMini.Shortcuts.Add(new RadShortcut(Keys.Control, Keys.D1));
            radMenuItemViewIndexing.Shortcuts.Add(new RadShortcut(Keys.Control, Keys.D2));
            radMenuItemViewFull.Shortcuts.Add(new RadShortcut(Keys.Control, Keys.D3));
        }

        /// <summary>
        /// Creates new recording and playback controls and wires their events to this form, then
        /// picks the recording source. It uses the saved setting, or, when that is empty, the
        /// recorder's default input device, which it saves back for next time. The phone item is
        /// checked when the configured telephone device name occurs in the source, ignoring case;
        /// otherwise the microphone item is checked when the microphone name does. With neither
        /// match, both items stay as they were.
        /// </summary>
        private void PrepareRecordingAndPlaybackControl()
        {
            recordingControl = new RecordingControl();
            playbackControl = new PlaybackControl();

            playbackControl.InitiateRecording += new EventHandler(InitiateRecording);
            playbackControl.SoundLoaded += new PlaybackControl.SoundLoadedEvent(playbackControl_SoundLoaded);
            playbackControl.InitiateAppend += new PlaybackControl.InitiateAppendEventHandler(playbackControl_InitiateAppend);
            playbackControl.QuickSave += new EventHandler(recordingInfoControl_QuickSave);

            recordingControl.TrackingNumberSet += new RecordingControl.TrackingNumberSetEventHandler(recordingControl_TrackingNumberSet);
            recordingControl.RecordingStateChanged += new RecordingControl.RecordingStateChangedEventHandler(recordingControl_RecordingStateChanged);
            recordingControl.RecordingCompleted += new RecordingControl.RecordingControlEventHandler(recordingControl_RecordingCompleted);
            recordingControl.RecordingStoppedIncomplete += new RecordingControl.RecordingControlEventHandler(recordingControl_RecordingStoppedIncomplete);

            SettingsManager settings = new SettingsManager(SettingsManager.AppSettingsPath);
            string recordingSource = settings.GetSetting(UserSettingsEnum.RecordingSource.ToString(), string.Empty);
            Utility.AddToDiagnosticsLog("Inside InitializeSettingsFile method recordingSource found to be:" + recordingSource);
            if (string.IsNullOrEmpty(recordingSource))
            {
                recordingSource = recordingControl.DefaultInputDevice;
                settings.SaveSetting(UserSettingsEnum.RecordingSource.ToString(), recordingSource);
                Utility.AddToDiagnosticsLog("Inside InitializeSettingsFile method recordingSource was empty so setting to:" + recordingSource);
            }

            recordingControl.RecordingDeviceProductName = recordingSource;
            if (recordingSource.ToLower().Contains(Convert.ToString(ConfigurationManager.AppSettings["USBTelephoneDeviceName"]).ToLower()))
            {
                SetRecordingSourceMenuItemChecked(radMenuItemPhone);
            }
            else if (recordingSource.ToLower().Contains(Convert.ToString(ConfigurationManager.AppSettings["USBMicrophoneDeviceName"]).ToLower()))
            {
                SetRecordingSourceMenuItemChecked(radMenuItemMicrophone);
            }
            recordingControl.RecordingDeviceProductName = recordingSource;
        }

        /// <summary>
        /// Under Mono the splash is shown and painted on the calling UI thread. Elsewhere a
        /// background STA thread runs ShowSplashForm, whose own form replaces the one created here.
        /// </summary>
        private static void BeginSplashScreen()
        {
            if (splashForm == null)
            {
                splashForm = new SplashForm();
            }
            if (Type.GetType("Mono.Runtime") != null)
            {
                // Mono's X11 driver hangs with a second UI thread (each thread's loop takes the other's X events): shown on this thread.
                splashForm.Show();
                splashForm.Refresh();
                return;
            }
            splashThread = new System.Threading.Thread(new System.Threading.ThreadStart(ShowSplashForm));
            splashThread.IsBackground = true;
            // WinForms windows need a single-threaded apartment; IsBackground lets the process end
            // even if the splash is never closed.
            splashThread.SetApartmentState(System.Threading.ApartmentState.STA);
            splashThread.Start();
        }

        /// <summary>
        /// BeginInvoke queues Close on the thread that owns the splash window instead of closing it
        /// from this thread; the field is not cleared afterwards.
        /// </summary>
        private static void CloseSplashScreen()
        {
            if (splashForm != null)
            {
                splashForm.BeginInvoke(new MethodInvoker(() => splashForm.Close()));
            }
        }

        /// <summary>
        /// Runs on the splash thread. ShowDialog keeps a message loop running there until the form
        /// closes, which ends the thread.
        /// </summary>
        public static void ShowSplashForm()
        {
            splashForm = new SplashForm();
            splashForm.ShowDialog();
        }

        /// <summary>
        /// Marks the list as needing a rebuild; recordingInfoControl_QuickSave acts on it.
        /// </summary>
        private void indexControl_NameChanged(object sender, EventArgs e)
        {
            PatientNameChanged = true;
        }

        /// <summary>
        /// Closing is refused while auto-record is on, the flag doesn't allow closing, and the user
        /// is logged in. Cleanup runs only after full authentication, so a close from a failed
        /// login touches no recording files.
        /// </summary>
        private void TraceVoiceMain_FormClosing(object sender, FormClosingEventArgs e)
        {
            if (AutoRecordEnabled && !AutoRecordAllowCloseEnabled && IsLoggedIn)
            {
                MessageBox.Show("You cannot close Trace Voice while in Auto Record mode");
                e.Cancel = true;
                return;
            }
            if (FormUserObj.IsFullyAuthenticated)
            {
                if (playbackControl != null)
                {
                    playbackControl.ClearAudioSession();
                }
                ClosingTraceVoiceCleanup(e);
            }
        }

        /// <summary>
        /// Raises the recorder's static exit flag before anything else. While recording, Yes stops
        /// the recording and quick-saves the data file before cleanup, and No cancels the close.
        /// Cleanup errors are logged and the window still closes.
        /// </summary>
        private void ClosingTraceVoiceCleanup(FormClosingEventArgs e)
        {
            RecordingControl.ApplicationExitFlag = true;
            try
            {
                if (recordingControl.CurrentRecordingState != RecordingStateEnum.Stopped)
                {
                    if (MessageBox.Show("You are currently recording do you still want to exit?", "Stop Recording Trace Voice On Demand", MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                    {
                        recordingControl.StopRecording();
                        QuickSaveToFile();
                    }
                    else
                    {
                        e.Cancel = true;
                        return;
                    }
                }
                FileCleanup();
            }
            catch (Exception ex)
            {
                Utility.AddToDiagnosticsLog("ERROR Inside TraceVoiceMain_FormClosing:" + ex.ToString());
            }
        }

        /// <summary>
        /// On first run (no settings file) it writes defaults; otherwise it applies AlwaysOnTop. It
        /// then disables menu items for devices that aren't connected. When user/team flags exist,
        /// it rewrites the auto-record, auto-save, allow-close, remember-passphrase and
        /// pause-timeout settings from them, so server flags replace any local value at each login.
        /// Any exception is logged and the remaining steps are skipped.
        /// </summary>
        private void InitializeSettings()
        {
            try
            {
                Utility.AddToDiagnosticsLog("Inside InitializeSettingsFile method");
                SettingsManager settings = new SettingsManager(SettingsManager.AppSettingsPath);

                // Runs only when the file doesn't exist yet, so these defaults never overwrite an
                // existing file.
                if (!File.Exists(SettingsManager.AppSettingsPath))
                {
                    settings.SaveSetting(UserSettingsEnum.AutoSaveInterval.ToString(), "15");
                    settings.SaveSetting(UserSettingsEnum.StartWithWindows.ToString(), "False");
                    settings.SaveSetting(UserSettingsEnum.SkipSeconds.ToString(), "10");
                    settings.SaveSetting(UserSettingsEnum.PollingInterval.ToString(), "20000");
                    settings.SaveSetting(UserSettingsEnum.LastUserName.ToString(), string.Empty);
                    settings.SaveSetting(UserSettingsEnum.ServerID.ToString(), string.Empty);
                    settings.SaveSetting(UserSettingsEnum.AppendMode.ToString(), "0");
                }
                else
                {
                    TopMost = Change.ToBool(settings.GetSetting(UserSettingsEnum.AlwaysOnTop.ToString(), "false"));
                }

                // Disabled items also shape later behaviour: a disabled phone item keeps the title
                // on Microphone and stops the device poll timer from being created.
                if (!Adapter.IsDeviceConnected(Convert.ToString(ConfigurationManager.AppSettings["USBTelephoneDeviceName"])))
                {
                    radMenuItemPhone.Enabled = false;
                }
                if (!Adapter.IsDeviceConnected(Convert.ToString(ConfigurationManager.AppSettings["USBMicrophoneDeviceName"])))
                {
                    radMenuItemMicrophone.Enabled = false;
                }

                // With no flag table at all, deleting is allowed and none of the flag-driven
                // settings are touched, so the previous values in the settings file stay.
                if (FormUserObj.UserAndTeamFlags == null)
                {
                    CanDeleteRecordings = true;
                }
                else
                {
                    // Flag names must match exactly, and values are compared with "True" ignoring
                    // case, so "true" and "TRUE" both count. A missing flag writes False.
                    if (FormUserObj.UserAndTeamFlags.Where(row => row.FlagName == "TV-AutoRecord" && string.Compare(row.Value_1, "True", true) == 0).Any())
                    {
                        settings.SaveSetting(UserSettingsEnum.AutoRecordMode.ToString(), "True");
                        if (radMenuItemPhone.Enabled)
                        {
                            // Watches for the phone adapter being unplugged while auto-recording.
                            autoRecordDevicePollTimer = new System.Windows.Forms.Timer { Interval = 2000 };
                            autoRecordDevicePollTimer.Tick += new EventHandler(autoRecordDevicePollTimer_Tick);
                            autoRecordDevicePollTimer.Start();
                        }
                    }
                    else
                    {
                        settings.SaveSetting(UserSettingsEnum.AutoRecordMode.ToString(), "False");
                    }

                    if (FormUserObj.UserAndTeamFlags.Where(row => row.FlagName == "TV-AutoRecordAutoSave" && string.Compare(row.Value_1, "True", true) == 0).Any())
                    {
                        settings.SaveSetting(UserSettingsEnum.AutoRecordAutoSave.ToString(), "True");
                    }
                    else
                    {
                        settings.SaveSetting(UserSettingsEnum.AutoRecordAutoSave.ToString(), "False");
                    }

                    if (FormUserObj.UserAndTeamFlags.Where(row => row.FlagName == "TV-AutoRecordAllowClose" && string.Compare(row.Value_1, "True", true) == 0).Any())
                    {
                        settings.SaveSetting(UserSettingsEnum.AutoRecordAllowClose.ToString(), "True");
                    }
                    else
                    {
                        settings.SaveSetting(UserSettingsEnum.AutoRecordAllowClose.ToString(), "False");
                    }

                    if (FormUserObj.UserAndTeamFlags.Where(row => row.FlagName == "TV-CanDeleteRecordings" && string.Compare(row.Value_1, "True", true) == 0).Any())
                    {
                        CanDeleteRecordings = true;
                    }

                    if (FormUserObj.UserAndTeamFlags.Where(row => row.FlagName == "TV-RememberPassphrase" && string.Compare(row.Value_1, "True", true) == 0).Count() > 0)
                    {
                        settings.SaveSetting(UserSettingsEnum.RememberPassphrase.ToString(), "True");
                    }
                    else
                    {
                        settings.SaveSetting(UserSettingsEnum.RememberPassphrase.ToString(), "False");
                    }

                    // Here the flag name is trimmed before comparing, and the first matching row's
                    // value is converted to an int; with no matching flag, 0 is written.
                    EnumerableRowCollection<FlagDataSet.ApplicationFlagsRow> pauseTimeoutFlags = FormUserObj.UserAndTeamFlags.Where(row => row.FlagName.Trim() == "TV-PauseTimeoutSeconds");
                    if (pauseTimeoutFlags.Count() > 0)
                    {
                        int pauseTimeout = pauseTimeoutFlags.First().Value_1.ToInt();
                        settings.SaveSetting(UserSettingsEnum.PauseTimeoutSeconds.ToString(), pauseTimeout);
                    }
                    else
                    {
                        settings.SaveSetting(UserSettingsEnum.PauseTimeoutSeconds.ToString(), 0);
                    }

                    // Starts polling every 2 seconds for the patient load file.
                    if (FormUserObj.UserAndTeamFlags.Where(row => row.FlagName == "TV-CustomUrlIntegrationOn" && string.Compare(row.Value_1, "True", true) == 0).Any())
                    {
                        patientLoadFilePollTimer = new System.Windows.Forms.Timer { Interval = 2000 };
                        patientLoadFilePollTimer.Tick += new EventHandler(patientLoadFilePollTimer_Tick);
                        patientLoadFilePollTimer.Start();
                    }

                    // Called after the pause timeout setting is written, and only when a flag
                    // table exists.
                    recordingControl.SetPauseButton();
                }
            }
            catch (Exception ex)
            {
                Utility.AddToDiagnosticsLog("ERROR Inside InitializeSettingsFile method:" + ex.ToString());
            }
        }

        /// <summary>
        /// Every 2 seconds, when no search is running and the load file exists, its text is read as
        /// an MRN and the file is deleted so it is processed only once; then the search runs. The
        /// flag is raised before the read, so no other tick starts a search until AutoSearch clears
        /// it. Errors are shown to the user.
        /// </summary>
        private void patientLoadFilePollTimer_Tick(object sender, EventArgs e)
        {
            try
            {
                if (!isAutoSearching)
                {
                    string patientLoadFile = Path.Combine(Utility.AppDirectory.FullName, "patientloadfile.txt");
                    if (File.Exists(patientLoadFile))
                    {
                        isAutoSearching = true;
                        string mrn = FileUtility.GetFileText(patientLoadFile);
                        FileUtility.DeleteIfExists(patientLoadFile);
                        AutoSearch(mrn);
                    }
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show("ERROR in patientLoadFilePollTimer_Tick: " + ex.Message);
            }
        }

        /// <summary>
        /// Every 2 seconds, when the phone device is missing and no alert is open, it logs, shows
        /// the reminder and, once the reminder is dismissed, raises deviceReconnected. The device
        /// is checked again only on the next tick, so the alert reappears if it is still unplugged.
        /// </summary>
        private void autoRecordDevicePollTimer_Tick(object sender, EventArgs e)
        {
            if (!isShowingDeviceAlertValue && !Adapter.IsDeviceConnected(Convert.ToString(ConfigurationManager.AppSettings["USBTelephoneDeviceName"])))
            {
                Utility.AddToDiagnosticsLog("Inside autoRecordDevicePollTimer_Tick method DEVICE WAS UNPLUGGED WHILE IN AUTO RECORD MODE");
                isShowingDeviceAlertValue = true;
                MessageBox.Show(Utility.DEVICE_REMINDER_TEXT, Utility.APPLICATION_NAME);
                isShowingDeviceAlertValue = false;
                deviceReconnected(this, new EventArgs());
            }
        }

        /// <summary>
        /// The recorder has assigned a tracking number: it is shown, and the search and
        /// notification links become usable.
        /// </summary>
        private void recordingControl_TrackingNumberSet(object sender, RecordingInfoEventArgs e)
        {
            SetTrackingNumber(e.TrackingNumber);
            searchLinkLabel.Enabled = true;
            notificationLinkLabel.Enabled = true;
        }

        /// <summary>
        /// Refreshes the title on each recording state change, so the bracketed source follows the
        /// current menu and device state.
        /// </summary>
        private void recordingControl_RecordingStateChanged(object sender, RecordingInfoEventArgs e)
        {
            SetFormTitle("[" + e.RecordingState + "]");
        }

        /// <summary>
        /// Shows the loading view, fetches standard fields for the user's home team and custom
        /// fields for the user (both keys encrypted), and caches them. If either call or cache
        /// write throws, both lists are read back from the caches, so a standard list fetched just
        /// before a failing custom call is replaced by its cached copy. A failing cache read is not
        /// caught and reaches the caller.
        /// </summary>
        private void LoadIndexingControls()
        {
            Utility.AddToDiagnosticsLog("Inside LoadIndexingControls");
            bottomControlsPanel.Controls.Clear();
            bottomControlsPanel.Controls.Add(loadingControl);

            TraceService traceService = Utility.GetWebServiceInstance();
            indexControl.UserID = FormUserObj.CurrentUser.UserID;
            try
            {
                indexControl.FormStandardFields = traceService.GetStandardFields(Encryption.EncryptString(FormUserObj.CurrentUser.HomeTeam));
                indexControl.FormCustomFields = traceService.GetCustomFields(Encryption.EncryptString(FormUserObj.CurrentUser.UserID));
                Utility.SaveObjectToFile(standardFieldsCacheFile, indexControl.FormStandardFields);
                Utility.SaveObjectToFile(customFieldsCacheFile, indexControl.FormCustomFields);
            }
            catch (Exception ex)
            {
                indexControl.FormStandardFields = (StandardFields)Utility.GetObjectFromFile(standardFieldsCacheFile);
                indexControl.FormCustomFields = (CustomFields)Utility.GetObjectFromFile(customFieldsCacheFile);
                Utility.AddToDiagnosticsLog("ERROR Inside LoadIndexingControls:" + ex.ToString());
            }

            // Rebuilds the form from the field lists and swaps it in for the loading view.
            indexControl.ReloadIndexingForm();
            bottomControlsPanel.Controls.Clear();
            bottomControlsPanel.Controls.Add(indexControl);
            Utility.AddToDiagnosticsLog("Finished LoadIndexingControls");
        }

        private void AddRecording(string trackNo, RecordingStatusEnum recordingStatusEnum)
        {
            recordings.Add(new RecordingInfo { TrackNo = trackNo, Status = recordingStatusEnum });
        }

        /// <summary>
        /// The recording ended without completing. The view returns to record mode, the list
        /// reloads, and the plain .wma beside the .enc file is deleted when the .enc exists; for
        /// example, "a.enc" removes "a.wma".
        /// </summary>
        private void recordingControl_RecordingStoppedIncomplete(object sender, RecordingInfoEventArgs e)
        {
            try
            {
                Utility.AddToDiagnosticsLog("Inside recordingControl_RecordingStoppedIncomplete");
                bottomControlsPanel.Controls.Clear();
                bottomControlsPanel.Controls.Add(loadingControl);
                ResetToRecordMode(false, string.Empty);
                LoadPreviousRecordingsAsynch();
                if (File.Exists(e.FileFullNameAndPath))
                {
                    File.Delete(e.FileFullNameAndPath.Replace(".enc", ".wma"));
                }
            }
            catch (Exception ex)
            {
                Utility.AddToDiagnosticsLog("ERROR Inside recordingInfoControl_RecordingStopped:" + ex.ToString());
                MessageBox.Show("An error occurred:" + ex.Message);
            }
        }

        /// <summary>
        /// Acts only when the finished encrypted file exists. It stores both durations and adds the
        /// earlier durations when appending, then quick-saves the data file. After that it either
        /// merges the appended audio through the editor, or uploads the file and then either
        /// auto-saves or returns to record mode. Errors are logged and shown.
        /// </summary>
        private void recordingControl_RecordingCompleted(object sender, RecordingInfoEventArgs e)
        {
            try
            {
                if (File.Exists(e.FileFullNameAndPath))
                {
                    Utility.AddToDiagnosticsLog("Inside recordingControl_RecordingCompleted");
                    bottomControlsPanel.Controls.Clear();
                    bottomControlsPanel.Controls.Add(loadingControl);
                    RecordingDurationWithPauses = e.RecordingDurationWithPauses;
                    RecordingDurationWithoutPauses = e.RecordingDurationWithoutPauses;

                    if (e.IsAppending)
                    {
                        RecordingData previousData = (RecordingData)Utility.GetObjectFromFile(UserManager.GetUserWorkingEncryptedData(FormUserObj.CurrentUser.UserID, e.TrackingNumber, FormUserObj.CurrentServer.ServerID).FullName);
                        // Durations are parsed and formatted as "hh\:mm\:ss"; previous 00:05:30
                        // plus new 00:02:45 gives 00:08:15. A sum of 24 hours or more keeps only
                        // the hours past whole days, because hh formats TimeSpan.Hours.
                        string durationFormat = "hh\\:mm\\:ss";
                        TimeSpan previousDuration = TimeSpan.ParseExact(previousData.Duration, durationFormat, System.Globalization.CultureInfo.InvariantCulture, System.Globalization.TimeSpanStyles.None);
                        TimeSpan previousDurationWithPauses = TimeSpan.ParseExact(previousData.DurationWithPauses, durationFormat, System.Globalization.CultureInfo.InvariantCulture, System.Globalization.TimeSpanStyles.None);
                        TimeSpan newDuration = TimeSpan.ParseExact(RecordingDurationWithoutPauses, durationFormat, System.Globalization.CultureInfo.InvariantCulture, System.Globalization.TimeSpanStyles.None);
                        TimeSpan newDurationWithPauses = TimeSpan.ParseExact(RecordingDurationWithPauses, durationFormat, System.Globalization.CultureInfo.InvariantCulture, System.Globalization.TimeSpanStyles.None);
                        RecordingDurationWithoutPauses = newDuration.Add(previousDuration).ToString(durationFormat);
                        RecordingDurationWithPauses = newDurationWithPauses.Add(previousDurationWithPauses).ToString(durationFormat);
                    }

                    // Written before the merge or upload, so the data file already holds the new
                    // durations and form values. It is keyed on CurrentTrackingNumber, not on
                    // e.TrackingNumber.
                    QuickSaveToFile();
                    Utility.AddToDiagnosticsLog("Inside recordingControl_RecordingCompleted finished calling QuickSaveToFile method");

                    // When appending, the earlier transaction and the appended one are merged
                    // through the audio editor. This branch neither resets the view nor reloads
                    // the list; audioSoundEditor1_SoundExportDone does that after an export.
                    if (e.IsAppending)
                    {
                        string transactionPath = UserManager.GetUserWorkingTransaction(FormUserObj.CurrentUser.UserID, e.TrackingNumber, FormUserObj.CurrentServer.ServerID).FullName;
                        string appendedTransactionPath = UserManager.GetUserWorkingAppendedTransaction(FormUserObj.CurrentUser.UserID, e.TrackingNumber, FormUserObj.CurrentServer.ServerID).FullName;
                        RecordingHelper recordingHelper = new RecordingHelper(this);
                        recordingHelper.MergeRecordings(transactionPath, appendedTransactionPath, audioSoundEditor1);
                    }
                    else
                    {
                        // For a new recording the encrypted file is uploaded. With auto-record and
                        // auto-save both on, it is saved right away through SaveSelected, which
                        // takes its durations from this form because the sender is not a row;
                        // otherwise the view returns to record mode.
                        RecordingHelper recordingHelper = new RecordingHelper(this);
                        recordingHelper.FtpFile(e.FileFullNameAndPath);
                        if (recordingControl.AutoRecordEnabled && recordingControl.AutoRecordAutoSaveEnabled)
                        {
                            SaveSelected(this, null);
                        }
                        else
                        {
                            ResetToRecordMode(false, string.Empty);
                            LoadPreviousRecordingsAsynch();
                        }
                        // The plain .wma next to the .enc is removed once the encrypted copy
                        // exists.
                        if (File.Exists(e.FileFullNameAndPath))
                        {
                            File.Delete(e.FileFullNameAndPath.Replace(".enc", ".wma"));
                        }
                    }
                    Utility.AddToDiagnosticsLog("Finished recordingControl_RecordingCompleted");
                }
            }
            catch (Exception ex)
            {
                Utility.AddToDiagnosticsLog("ERROR Inside recordingInfoControl_RecordingSelected:" + ex.ToString());
                MessageBox.Show("An error occurred:" + ex.Message);
            }
        }

        /// <summary>
        /// Ignored while recording. Otherwise it resets all rows and marks the chosen row as
        /// editing, with its action icons shown. It then decrypts the audio into the working folder
        /// and loads it into the player, or shows a link to the server when only data remains, and
        /// loads the data file on a worker behind the loading view. Rows are found by the name
        /// "recordingControl_" plus the tracking number, so a missing row makes SetStatusText throw
        /// and the catch reports it.
        /// </summary>
        private void recordingInfoControl_RecordingSelected(object sender, RecordingInfoEventArgs e)
        {
            Utility.AddToDiagnosticsLog("Inside recordingInfoControl_RecordingSelected");
            try
            {
                if (recordingControl.CurrentRecordingState == RecordingStateEnum.Stopped)
                {
                    ClearAll();
                    string controlName = "recordingControl_" + e.TrackingNumber;
                    RecordingInfoControl infoControl = (RecordingInfoControl)stackPanelRecordings.Controls[controlName];
                    infoControl.SetStatusText(EDITING_STATUS_TEXT);

                    Control infoPanel = (RadPanel)infoControl.Controls["infoPanel"];
                    infoPanel.BackColor = selectedBackgroundColor;
                    ((Panel)indexControl.Controls["indexingPanel"]).BackColor = selectedBackgroundColor;
                    ((PictureBox)infoPanel.Controls["deletePictureBox"]).Visible = CanDeleteRecordings;
                    ((PictureBox)infoPanel.Controls["saveFinalPictureBox"]).Visible = true;
                    ((PictureBox)infoPanel.Controls["saveLocalPictureBox"]).Visible = true;

                    // Audio stays encrypted at rest, and a plain copy is written only when a row
                    // is selected. The player is added only if it is not already in the top panel,
                    // looked up by the name "playbackControl".
                    FileInfo encryptedTransaction = UserManager.GetUserWorkingEncryptedTransaction(FormUserObj.CurrentUser.UserID, e.TrackingNumber, FormUserObj.CurrentServer.ServerID);
                    if (encryptedTransaction.Exists)
                    {
                        playbackControl.ClearAudioSession();
                        FileInfo transaction = UserManager.GetUserWorkingTransaction(FormUserObj.CurrentUser.UserID, e.TrackingNumber, FormUserObj.CurrentServer.ServerID);
                        Encryption.DecryptFile(encryptedTransaction.FullName, transaction.FullName);
                        playbackControl.LoadFile(transaction.FullName, 0);
                        playbackControl.TrackingNumber = e.TrackingNumber;
                        if (topControlsPanel.Controls["playbackControl"] == null)
                        {
                            topControlsPanel.Controls.Clear();
                            topControlsPanel.Controls.Add(playbackControl);
                        }
                    }
                    else
                    {
                        // With no local audio, the top panel gets a link that opens the
                        // recording's server page. The link uses CurrentTrackingNumber, which
                        // SetTrackingNumber sets below before the link can be clicked.
                        topControlsPanel.Controls.Clear();
                        LinkLabel noRecordingLabel = new LinkLabel();
                        noRecordingLabel.Width = 190;
                        noRecordingLabel.Click += new EventHandler(noRecordingLabel_Click);
                        noRecordingLabel.Text = "Recording moved to server";
                        topControlsPanel.Controls.Add(noRecordingLabel);
                    }

                    bottomControlsPanel.Controls.Clear();
                    bottomControlsPanel.Controls.Add(loadingControl);

                    // A new worker is started for each selection; the loading view stays until its
                    // completion swaps the indexing form back in.
                    BackgroundWorker loadRecordingDataWorker = new BackgroundWorker { WorkerSupportsCancellation = false };
                    loadRecordingDataWorker.DoWork += new DoWorkEventHandler(loadRecordingDataWorker_DoWork);
                    loadRecordingDataWorker.RunWorkerCompleted += new RunWorkerCompletedEventHandler(loadRecordingDataWorker_RunWorkerCompleted);
                    loadRecordingDataWorker.RunWorkerAsync(e);

                    // Set right away, while the data file is still loading, so the label and
                    // notification link reflect the new row immediately.
                    SetTrackingNumber(e.TrackingNumber);
                    notificationLinkLabel.Enabled = true;
                }
            }
            catch (Exception ex)
            {
                Utility.AddToDiagnosticsLog("ERROR Inside recordingInfoControl_RecordingSelected:" + ex.ToString());
                MessageBox.Show("An error occurred:" + ex.Message);
            }
            Utility.AddToDiagnosticsLog("Finished recordingInfoControl_RecordingSelected");
        }

        /// <summary>
        /// Runs on a worker thread. It reads the recording's data file and, when the file exists,
        /// stores it in CurrentRecordingData and copies its field lists and comment into the
        /// indexing control; that control is rebuilt only in the completion handler. Exceptions are
        /// logged here and never reach RunWorkerCompleted.
        /// </summary>
        private void loadRecordingDataWorker_DoWork(object sender, DoWorkEventArgs e)
        {
            try
            {
                RecordingInfoEventArgs recordingArgs = (RecordingInfoEventArgs)e.Argument;
                FileInfo dataFile = UserManager.GetUserWorkingEncryptedData(FormUserObj.CurrentUser.UserID, recordingArgs.TrackingNumber, FormUserObj.CurrentServer.ServerID);
                if (dataFile.Exists)
                {
                    RecordingData recordingData = (RecordingData)Utility.GetObjectFromFile(dataFile.FullName);
                    CurrentRecordingData = recordingData;
                    indexControl.FormStandardFields = recordingData.StandardFieldsList;
                    indexControl.FormCustomFields = recordingData.CustomFieldsList;
                    indexControl.Comment = recordingData.Comment;
                    Utility.AddToDiagnosticsLog("Inside loadRecordingDataWorker_DoWork TRACE");
                }
            }
            catch (Exception ex)
            {
                Utility.AddToDiagnosticsLog("ERROR Inside loadRecordingDataWorker_DoWork method:" + ex.ToString());
            }
        }

        /// <summary>
        /// Back on the UI thread: loads notifications from the selected data, or empty ones, passes
        /// the data to the indexing control, rebuilds the control and swaps it in for the loading
        /// view.
        /// </summary>
        private void loadRecordingDataWorker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            if (e.Error != null)
            {
                MessageBox.Show(string.Format("An error occurred: {0}", e.Error.Message), Utility.APPLICATION_NAME);
                Utility.AddToDiagnosticsLog("ERROR in loadRecordingDataWorker_RunWorkerCompleted:" + e.Error.Message);
                return;
            }

            if (CurrentRecordingData != null)
            {
                notificationControl.LoadControl((string[])CurrentRecordingData.NotificationItems, CurrentRecordingData.NotificationMessage);
            }
            else
            {
                notificationControl.LoadControl(null, string.Empty);
            }

            indexControl.CurrentRecordingData = CurrentRecordingData;
            indexControl.ReloadIndexingForm();
            bottomControlsPanel.Controls.Clear();
            bottomControlsPanel.Controls.Add(indexControl);
        }

        /// <summary>
        /// Each call starts its own worker. LoadRecordings runs on the pool thread and refills the
        /// shared lists, and the completion handler rebuilds the panel on the UI thread.
        /// </summary>
        private void LoadPreviousRecordingsAsynch()
        {
            BackgroundWorker worker = new BackgroundWorker { WorkerSupportsCancellation = false };
            worker.DoWork += new DoWorkEventHandler(loadPreviousRecordingsDataWorker_DoWork);
            worker.RunWorkerCompleted += new RunWorkerCompletedEventHandler(loadPreviousRecordingsDataWorker_RunWorkerCompleted);
            worker.RunWorkerAsync(null);
        }

        private void loadPreviousRecordingsDataWorker_DoWork(object sender, DoWorkEventArgs e)
        {
            LoadRecordings();
        }

        /// <summary>
        /// Clears both shared lists, then reads every encrypted data file for this user and server,
        /// newest first, and builds one row control and one RecordingInfo per file. With
        /// auto-record and auto-save on, the file lookup gets 20 as an extra argument. An exception
        /// stops the loop and is only logged, leaving the rows built so far.
        /// </summary>
        private void LoadRecordings()
        {
            Utility.AddToDiagnosticsLog("Inside LoadRecordings method");
            recordings.Clear();
            recordingInfoControlsCollection.Clear();
            try
            {
                FileSystemInfo[] dataFiles = null;
                if (recordingControl.AutoRecordEnabled && recordingControl.AutoRecordAutoSaveEnabled)
                {
                    dataFiles = UserManager.GetUserWorkingEncryptedDataFiles(FormUserObj.CurrentUser.UserID, FormUserObj.CurrentServer.ServerID, 20);
                }
                else
                {
                    dataFiles = UserManager.GetUserWorkingEncryptedDataFiles(FormUserObj.CurrentUser.UserID, FormUserObj.CurrentServer.ServerID);
                }
                // CompareFileByDate orders files by creation time, newest first.
                Array.Sort(dataFiles, new Comparison<FileSystemInfo>(CompareFileByDate));

                foreach (FileSystemInfo dataFile in dataFiles)
                {
                    RecordingData recordingData = null;
                    // Each file is decrypted as a stream with the shared key and deserialized
                    // directly from that stream with BinaryFormatter; the names read here are only
                    // logged.
                    using (FileStream fileStream = File.Open(dataFile.FullName, FileMode.Open, FileAccess.Read))
                    {
                        using (CryptoStream cryptoStream = new CryptoStream(fileStream, Encryption.GetKey().CreateDecryptor(), CryptoStreamMode.Read))
                        {
                            recordingData = (RecordingData)new BinaryFormatter().Deserialize(cryptoStream);
                            string savedLastName = Utility.GetStandardFieldSavedValue(recordingData.StandardFieldsList.Fields, StandardFieldEnum.PatientLastName);
                            string savedFirstName = Utility.GetStandardFieldSavedValue(recordingData.StandardFieldsList.Fields, StandardFieldEnum.PatientFirstName);
                            Utility.AddToDiagnosticsLog("Finished LoadRecordings method recording data recovered name found was [" + savedLastName + "," + savedFirstName + "] for file [" + dataFile.FullName + "]");
                        }
                        fileStream.Close();
                    }

                    string lastName = Utility.GetStandardFieldSavedValue(recordingData.StandardFieldsList.Fields, StandardFieldEnum.PatientLastName);
                    string firstName = Utility.GetStandardFieldSavedValue(recordingData.StandardFieldsList.Fields, StandardFieldEnum.PatientFirstName);
                    string accountNumber;

                    // An empty track number marks a recording saved offline with no server number
                    // yet. Its row shows "Pending_" plus the creation date, and its path drops
                    // "_data" from the data file name, e.g. "x_data.enc" becomes "x.enc".
                    if (string.IsNullOrEmpty(recordingData.TrackNo))
                    {
                        Utility.AddToDiagnosticsLog("Finished LoadRecordings method offline file found");
                        AddRecording(recordingData.TrackNo, RecordingStatusEnum.SavedOffline);
                        RecordingInfoControl offlineControl = new RecordingInfoControl
                        {
                            RecordingFilePath = dataFile.FullName.Replace("_data", string.Empty),
                            RecordingDurationWithPauses = recordingData.DurationWithPauses,
                            RecordingDurationWithoutPauses = recordingData.Duration,
                            Name = "recordingControl_" + recordingData.TrackNo,
                            TrackingNumber = recordingData.TrackNo,
                            IsSaved = false,
                            UserID = formUserObj.CurrentUser.UserID
                        };
                        offlineControl.SaveSelected += new EventHandler(SaveSelected);
                        offlineControl.ResetViewToDefault += new EventHandler(ResetViewToDefault);
                        offlineControl.SetStatusText(NOT_SAVED_STATUS_TEXT);
                        offlineControl.RecordingSelected += new RecordingInfoControl.RecordingInfoControlEventHandler(recordingInfoControl_RecordingSelected);
                        offlineControl.QuickSave += new EventHandler(recordingInfoControl_QuickSave);
                        offlineControl.trackingNumberLink.Text = "Pending_" + recordingData.CreatedDate.ToShortDateString();
                        offlineControl.trackingNumberLink.Links[0].LinkData = recordingData.TrackNo;
                        offlineControl.nameLabel.Text = Utility.DisplayName(firstName, lastName, false);
                        offlineControl.createdDateLabel.Text = recordingData.CreatedDate.ToString();
                        accountNumber = Utility.GetStandardFieldSavedValue(recordingData.StandardFieldsList.Fields, StandardFieldEnum.AccountNumber);
                        offlineControl.accountNumberLabel.Text = accountNumber;
                        ((RadPanel)offlineControl.Controls["infoPanel"]).BackColor = unsavedBackgroundColor;
                        recordingInfoControlsCollection.Add(offlineControl);
                    }
                    else if (recordingData.SavedToServer)
                    {
                        // Saved to the server: the tracking number link is disabled and the row
                        // takes the saved colour.
                        Utility.AddToDiagnosticsLog("Finished LoadRecordings method previously saved file found");
                        AddRecording(recordingData.TrackNo, RecordingStatusEnum.Saved);
                        RecordingInfoControl savedControl = new RecordingInfoControl
                        {
                            RecordingFilePath = dataFile.FullName,
                            Name = "recordingControl_" + recordingData.TrackNo,
                            TrackingNumber = recordingData.TrackNo,
                            IsSaved = true,
                            UserID = formUserObj.CurrentUser.UserID
                        };
                        savedControl.SaveSelected += new EventHandler(SaveSelected);
                        savedControl.ResetViewToDefault += new EventHandler(ResetViewToDefault);
                        savedControl.RecordingSelected += new RecordingInfoControl.RecordingInfoControlEventHandler(recordingInfoControl_RecordingSelected);
                        savedControl.QuickSave += new EventHandler(recordingInfoControl_QuickSave);
                        savedControl.RecordingDurationWithPauses = recordingData.DurationWithPauses;
                        savedControl.RecordingDurationWithoutPauses = recordingData.Duration;
                        savedControl.SetStatusText(SAVED_STATUS_TEXT);
                        savedControl.trackingNumberLink.Text = recordingData.TrackNo;
                        savedControl.trackingNumberLink.Links[0].LinkData = recordingData.TrackNo;
                        savedControl.trackingNumberLink.Enabled = false;
                        savedControl.nameLabel.Text = Utility.DisplayName(firstName, lastName, false);
                        savedControl.createdDateLabel.Text = recordingData.CreatedDate.ToString();
                        accountNumber = Utility.GetStandardFieldSavedValue(recordingData.StandardFieldsList.Fields, StandardFieldEnum.AccountNumber);
                        savedControl.accountNumberLabel.Text = accountNumber;
                        ((RadPanel)savedControl.Controls["infoPanel"]).BackColor = savedBackgroundColor;
                        recordingInfoControlsCollection.Add(savedControl);
                    }
                    else
                    {
                        // Has a tracking number but isn't saved to the server. The date shown is
                        // the data file's creation time, not CreatedDate.
                        Utility.AddToDiagnosticsLog("Finished LoadRecordings method unsaved file found");
                        AddRecording(recordingData.TrackNo, RecordingStatusEnum.Unsaved);
                        RecordingInfoControl unsavedControl = new RecordingInfoControl
                        {
                            Name = "recordingControl_" + recordingData.TrackNo,
                            TrackingNumber = recordingData.TrackNo,
                            RecordingFilePath = dataFile.FullName,
                            IsSaved = false,
                            UserID = formUserObj.CurrentUser.UserID
                        };
                        unsavedControl.SaveSelected += new EventHandler(SaveSelected);
                        unsavedControl.ResetViewToDefault += new EventHandler(ResetViewToDefault);
                        unsavedControl.RecordingSelected += new RecordingInfoControl.RecordingInfoControlEventHandler(recordingInfoControl_RecordingSelected);
                        unsavedControl.QuickSave += new EventHandler(recordingInfoControl_QuickSave);
                        unsavedControl.SetStatusText(NOT_SAVED_STATUS_TEXT);
                        unsavedControl.trackingNumberLink.Text = recordingData.TrackNo;
                        unsavedControl.trackingNumberLink.Links[0].LinkData = recordingData.TrackNo;
                        unsavedControl.nameLabel.Text = Utility.DisplayName(firstName, lastName, false);
                        unsavedControl.createdDateLabel.Text = dataFile.CreationTime.ToString();
                        accountNumber = Utility.GetStandardFieldSavedValue(recordingData.StandardFieldsList.Fields, StandardFieldEnum.AccountNumber);
                        unsavedControl.accountNumberLabel.Text = accountNumber;
                        unsavedControl.RecordingDurationWithPauses = recordingData.DurationWithPauses;
                        unsavedControl.RecordingDurationWithoutPauses = recordingData.Duration;
                        ((RadPanel)unsavedControl.Controls["infoPanel"]).BackColor = unsavedBackgroundColor;
                        recordingInfoControlsCollection.Add(unsavedControl);
                    }
                }
            }
            catch (Exception ex)
            {
                Utility.AddToDiagnosticsLog("ERROR Inside LoadRecordings:" + ex.ToString());
            }
            Utility.AddToDiagnosticsLog("Finished LoadRecordings method");
        }

        /// <summary>
        /// Runs only when at least one recording was loaded. Encrypted transaction files whose name
        /// contains no known track number, and which were created before 30.Days().Ago(), go to the
        /// user's archive, or are deleted when the archive already holds that name. Any error
        /// silently stops the pass.
        /// </summary>
        private void ProcessStrandedFiles()
        {
            if (recordings == null || recordings.Count == 0)
            {
                return;
            }
            try
            {
                FileSystemInfo[] transactionFiles = UserManager.GetUserWorkingEncryptedTransactionFiles(FormUserObj.CurrentUser.UserID, FormUserObj.CurrentServer.ServerID);
                for (int i = 0; i < transactionFiles.Length; i++)
                {
                    FileSystemInfo file = transactionFiles[i];
                    if (!recordings.Any(row => file.Name.Contains(row.TrackNo)) && file.CreationTime < 30.Days().Ago())
                    {
                        string archivePath = Path.Combine(UserManager.GetUserArchiveFolder(FormUserObj.CurrentUser.UserID).FullName, file.Name);
                        if (!File.Exists(archivePath))
                        {
                            File.Move(file.FullName, archivePath);
                        }
                        else
                        {
                            File.Delete(file.FullName);
                        }
                    }
                }
            }
            catch
            {
            }
        }

        private void loadPreviousRecordingsDataWorker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            // A load started while the window closed ends after it is gone: there is no list left to show.
            if (IsDisposed)
            {
                return;
            }
            // On error the message is shown and the list stays as it was.
            if (e.Error != null)
            {
                MessageBox.Show(string.Format("An error occurred: {0}", e.Error.Message), Utility.APPLICATION_NAME);
                return;
            }
            RefreshRecordingsListFromCollection();
        }

        /// <summary>
        /// Replaces the stack panel with a new empty one and puts it in the right panel. It then
        /// adds every row from the collection, or a single label when there are none. Odd-indexed
        /// rows that aren't saved get a yellow tint; with four unsaved rows, rows 1 and 3 are
        /// tinted.
        /// </summary>
        private void RefreshRecordingsListFromCollection()
        {
            try
            {
                DisposeAndResetStackPanel();
                if (!rightPanel.Controls.Contains(stackPanelRecordings))
                {
                    rightPanel.Controls.Add(stackPanelRecordings);
                }
                stackPanelRecordings.Controls.Clear();

                if (recordingInfoControlsCollection.Count == 0)
                {
                    Label noRecordingsLabel = new Label();
                    noRecordingsLabel.Text = Utility.NO_RECORDINGS;
                    stackPanelRecordings.Controls.Add(noRecordingsLabel);
                }
                else
                {
                    int index = 0;
                    foreach (RecordingInfoControl infoControl in recordingInfoControlsCollection)
                    {
                        if (index % 2 == 1 && !infoControl.IsSaved)
                        {
                            infoControl.infoPanel.BackColor = Utility.TraceYellow4;
                        }
                        stackPanelRecordings.Controls.Add(infoControl);
                        index++;
                    }
                }
            }
            catch (Exception ex)
            {
                Utility.AddToDiagnosticsLog("ERROR Inside RefreshRecordingsListFromCollection():" + ex.ToString());
                MessageBox.Show("An error occurred:" + ex.Message);
            }
        }

        /// <summary>
        /// Disposes each row control and the old panel, then creates a replacement sized for the
        /// screen DPI: 184 wide at 96 DPI and 208 from 120 DPI up (DpiX above 119). The field now
        /// points to a new panel with no parent, so the caller must add it, as
        /// RefreshRecordingsListFromCollection does.
        /// </summary>
        public void DisposeAndResetStackPanel()
        {
            int dpiX;
            Size panelSize;

            foreach (Control control in stackPanelRecordings.Controls)
            {
                if (control is RecordingInfoControl)
                {
                    control.Dispose();
                }
            }
            stackPanelRecordings.Dispose();

            using (Graphics graphics = CreateGraphics())
            {
                dpiX = (int)graphics.DpiX;
            }
            panelSize = new Size(184, 435);
            if (dpiX > 119)
            {
                panelSize = new Size(208, 435);
            }
            stackPanelRecordings = new StackPanel { Name = "indexingPanel", AutoScroll = true, Size = panelSize };
        }

        /// <summary>
        /// If the web call throws, this shows the error and returns null, and Export passes that
        /// null on.
        /// </summary>
        private DataSet GetRecordingsDataSet(string transactionType, int numberOfItemsToFetch, string userID)
        {
            DataSet recordingsDataSet = null;
            try
            {
                recordingsDataSet = Utility.GetWebServiceInstance().GetRecentRecordings(transactionType, numberOfItemsToFetch, userID);
            }
            catch (Exception ex)
            {
                Utility.AddToDiagnosticsLog("ERROR Inside GetRecordingsDataSet method:" + ex.ToString());
                MessageBox.Show("An error occurred:" + ex.Message);
            }
            return recordingsDataSet;
        }

        /// <summary>
        /// Keeps exactly one view item checked.
        /// </summary>
        private void SetCheckedViewMenuItem(RadMenuItem selectedMenuItem)
        {
            radMenuItemViewMini.IsChecked = false;
            radMenuItemViewIndexing.IsChecked = false;
            radMenuItemViewFull.IsChecked = false;
            selectedMenuItem.IsChecked = true;
        }

        /// <summary>
        /// These three handlers do the same as the radMenuItemView handlers further down.
        /// </summary>
        private void miniModeMenuItem_Click(object sender, EventArgs e)
        {
            SetViewMode(ViewMode.MiniMode);
        }

        private void indexingModeMenuItem_Click(object sender, EventArgs e)
        {
            SetViewMode(ViewMode.IndexingMode);
        }

        private void fullModeMenuItem_Click(object sender, EventArgs e)
        {
            SetViewMode(ViewMode.FullMode);
        }

        /// <summary>
        /// While recording, it asks first. Yes stops the recording, quick-saves and restarts
        /// auto-record when that is on; No returns with the view and the saved mode unchanged. Each
        /// known mode clears the selection and sets the window size, and mini also returns to
        /// record mode. The chosen mode is then saved as its int value, so RestoreState can reapply
        /// it at the next start.
        /// </summary>
        private void SetViewMode(ViewMode viewMode)
        {
            try
            {
                if (recordingControl.CurrentRecordingState != RecordingStateEnum.Stopped)
                {
                    if (MessageBox.Show("Would you like to end the current recording in order to switch out your view mode?", "Stop Recording Trace Voice On Demand", MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                    {
                        recordingControl.StopRecording();
                        QuickSaveToFile();
                        if (AutoRecordEnabled)
                        {
                            recordingControl.StartAutoRecord();
                        }
                    }
                    else
                    {
                        return;
                    }
                }

                // Full view is wider from 120 DPI up: 570 instead of 455, with a height of 471
                // either way.
                int dpiX;
                using (Graphics graphics = CreateGraphics())
                {
                    dpiX = (int)graphics.DpiX;
                }

                switch (viewMode)
                {
                    case ViewMode.FullMode:
                        Utility.AddToDiagnosticsLog("Inside SetViewMode method FullMode");
                        ClearAll();
                        Height = 471;
                        if (dpiX > 119)
                        {
                            Width = 570;
                        }
                        else
                        {
                            Width = 455;
                        }
                        SetCheckedViewMenuItem(radMenuItemViewFull);
                        break;
                    case ViewMode.IndexingMode:
                        Utility.AddToDiagnosticsLog("Inside SetViewMode method IndexingMode");
                        ClearAll();
                        Height = 471;
                        Width = 268;
                        SetCheckedViewMenuItem(radMenuItemViewIndexing);
                        break;
                    case ViewMode.MiniMode:
                        Utility.AddToDiagnosticsLog("Inside SetViewMode method MiniMode");
                        ClearAll();
                        ResetToRecordMode(false, string.Empty);
                        Height = 140;
                        Width = 268;
                        SetCheckedViewMenuItem(radMenuItemViewMini);
                        break;
                    default:
                        Utility.AddToDiagnosticsLog("Inside SetViewMode method default switch");
                        break;
                }

                new SettingsManager(SettingsManager.AppSettingsPath).SaveSetting(ApplicationSettingsEnum.ViewMode.ToString(), (int)viewMode);
            }
            catch (Exception ex)
            {
                Utility.AddToDiagnosticsLog("ERROR Inside SetViewMode method:" + ex.ToString());
                MessageBox.Show("An error occurred:" + ex.Message);
            }
        }

        /// <summary>
        /// Returns to the indexing view without reloading the field definitions, so entered values
        /// stay.
        /// </summary>
        private void IndexViewSwitch(object sender, EventArgs e)
        {
            bottomControlsPanel.Controls.Clear();
            bottomControlsPanel.Controls.Add(indexControl);
        }

        /// <summary>
        /// Full reset when a row asks for it: clears highlights, reloads the field definitions and
        /// the list, shows the recorder and clears the tracking number.
        /// </summary>
        private void ResetViewToDefault(object sender, EventArgs e)
        {
            ClearAll();
            bottomControlsPanel.Controls.Clear();
            bottomControlsPanel.Controls.Add(indexControl);
            LoadIndexingControls();
            topControlsPanel.Controls.Clear();
            topControlsPanel.Controls.Add(recordingControl);
            LoadPreviousRecordingsAsynch();
            SetTrackingNumber(string.Empty);
        }

        /// <summary>
        /// The link text doubles as state. "Search" runs a search; "&lt; Back" returns to a
        /// reloaded indexing form and restores the text; any other text does nothing.
        /// </summary>
        private void searchLinkLabel_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            if (searchLinkLabel.Text == "Search")
            {
                DoSearch();
                return;
            }
            if (searchLinkLabel.Text == "< Back")
            {
                bottomControlsPanel.Controls.Clear();
                bottomControlsPanel.Controls.Add(indexControl);
                LoadIndexingControls();
                searchLinkLabel.Text = "Search";
            }
        }

        /// <summary>
        /// Copies the form's values into the standard fields, changing them in place. It searches
        /// only when at least one of six text fields has a value or the date of birth is later than
        /// 1 January 1900. For example, a date of birth of 1980-05-01 alone is enough, while an
        /// empty form only shows a message. Parse errors are caught and shown.
        /// </summary>
        private void DoSearch()
        {
            try
            {
                Utility.AddToDiagnosticsLog("Inside searchLinkLabel_LinkClicked");
                searchResultsControl.FormStandardFields = SetStandardFieldSavedValues(indexControl.FormStandardFields);
                searchResultsControl.UserID = FormUserObj.CurrentUser.UserID;

                bool hasSearchValue = false;
                foreach (StandardField field in searchResultsControl.FormStandardFields.Fields)
                {
                    switch (field.FieldID)
                    {
                        case (int)StandardFieldEnum.PatientLastName:
                        case (int)StandardFieldEnum.PatientFirstName:
                        case (int)StandardFieldEnum.AccountNumber:
                        case (int)StandardFieldEnum.MedicalRecordNumber:
                        case (int)StandardFieldEnum.Payer:
                        case (int)StandardFieldEnum.PatientInsuranceID:
                            if (!string.IsNullOrEmpty(field.SavedValue))
                            {
                                hasSearchValue = true;
                            }
                            break;
                        case (int)StandardFieldEnum.DateOfBirth:
                            // DateTime.Parse uses the current culture, matching how the saved
                            // value was written with Convert.ToString.
                            if (!string.IsNullOrEmpty(field.SavedValue) && DateTime.Parse(field.SavedValue) > new DateTime(1900, 1, 1))
                            {
                                hasSearchValue = true;
                            }
                            break;
                    }
                }

                if (hasSearchValue)
                {
                    searchLinkLabel.Text = "< Back";
                    bottomControlsPanel.Controls.Clear();
                    searchResultsControl.DoSearch();
                    bottomControlsPanel.Controls.Add(searchResultsControl);
                    Utility.AddToDiagnosticsLog("Finished searchLinkLabel_LinkClicked search results returned");
                }
                else
                {
                    MessageBox.Show("No data entered into search fields");
                    Utility.AddToDiagnosticsLog("Finished searchLinkLabel_LinkClicked NO search results returned");
                }
            }
            catch (Exception ex)
            {
                Utility.AddToDiagnosticsLog("ERROR Inside DoSearch():" + ex.ToString());
                MessageBox.Show("An error occurred during search:" + ex.Message);
            }
        }

        /// <summary>
        /// Fills the indexing form from the chosen patient, locks those fields and shows the form
        /// again; a missing control is reported through the catch.
        /// </summary>
        private void searchResultsControl_PatientSelected(object sender, SelectedPatientEventArgs e)
        {
            try
            {
                PatientSearchItem patientSearchItem = e.SelectedPatientSearchItem;
                DisableIndexingControls(patientSearchItem);
                bottomControlsPanel.Controls.Clear();
                bottomControlsPanel.Controls.Add(indexControl);
            }
            catch (Exception ex)
            {
                Utility.AddToDiagnosticsLog("ERROR Inside searchResultsControl_PatientSelected method:" + ex.ToString());
                MessageBox.Show("An error occurred:" + ex.Message);
            }
        }

        /// <summary>
        /// The visit ID boxes are looked up as direct children and stay editable; the other fields
        /// are found anywhere below the panel and disabled. Find returns an empty array for an
        /// unknown name, so [0] throws. Dates and payer are written only when the search item has
        /// them, but they are disabled either way.
        /// </summary>
        private void DisableIndexingControls(PatientSearchItem patientSearchItem)
        {
            Control indexingPanel = indexControl.Controls["indexingPanel"];

            indexingPanel.Controls["hl7VisitIDTextBox"].Text = patientSearchItem.Hl7VisitID;
            indexingPanel.Controls["visitIDTextBox"].Text = patientSearchItem.VisitID;
            indexingPanel.Controls.Find("patientLastNameTextBox", true)[0].Text = patientSearchItem.LastName;
            indexingPanel.Controls.Find("patientLastNameTextBox", true)[0].Enabled = false;
            indexingPanel.Controls.Find("patientFirstNameTextBox", true)[0].Text = patientSearchItem.FirstName;
            indexingPanel.Controls.Find("patientFirstNameTextBox", true)[0].Enabled = false;
            indexingPanel.Controls.Find("accountNumberTextBox", true)[0].Text = patientSearchItem.AccountNumber;
            indexingPanel.Controls.Find("accountNumberTextBox", true)[0].Enabled = false;
            indexingPanel.Controls.Find("medicalRecordNumberTextBox", true)[0].Text = patientSearchItem.MedicalRecordNumber;
            indexingPanel.Controls.Find("medicalRecordNumberTextBox", true)[0].Enabled = false;

            if (!string.IsNullOrEmpty(patientSearchItem.DateOfBirth))
            {
                DateTime dateOfBirth = DateTime.Parse(patientSearchItem.DateOfBirth);
                ((SmartDateTimePicker)indexingPanel.Controls.Find("dateOfBirth", true)[0]).Value = dateOfBirth;
            }
            indexingPanel.Controls.Find("dateOfBirth", true)[0].Enabled = false;

            if (!string.IsNullOrEmpty(patientSearchItem.AdmitDate))
            {
                DateTime admitDate = DateTime.Parse(patientSearchItem.AdmitDate);
                ((SmartDateTimePicker)indexingPanel.Controls.Find("admitDate", true)[0]).Value = admitDate;
            }
            indexingPanel.Controls.Find("admitDate", true)[0].Enabled = false;

            indexingPanel.Controls.Find("insuranceIDTextBox", true)[0].Text = patientSearchItem.InsurancePolicyNumber;
            indexingPanel.Controls.Find("insuranceIDTextBox", true)[0].Enabled = false;

            if (!string.IsNullOrEmpty(patientSearchItem.InsuranceProvider))
            {
                ((ComboBox)indexingPanel.Controls.Find("payerComboBox", true)[0]).Text = patientSearchItem.InsuranceProvider;
            }
            ((ComboBox)indexingPanel.Controls.Find("payerComboBox", true)[0]).Enabled = false;
        }

        /// <summary>
        /// Saves the recording in CurrentTrackingNumber to the server. A row sender supplies only
        /// its durations; otherwise this form's durations are used, and in auto-record mode the
        /// with-pauses value is replaced by the one without pauses. Outside auto-record it stops
        /// with a message when required fields are missing. After saving it returns to record mode,
        /// reloads the list and restarts auto-record when that is on without auto-save. Errors are
        /// only logged.
        /// </summary>
        private void SaveSelected(object sender, EventArgs e)
        {
            Utility.AddToDiagnosticsLog("Inside SaveSelected method");
            try
            {
                string durationWithPauses = RecordingDurationWithPauses;
                string durationWithoutPauses = RecordingDurationWithoutPauses;
                if (sender is RecordingInfoControl)
                {
                    RecordingInfoControl infoControl = (RecordingInfoControl)sender;
                    durationWithPauses = infoControl.RecordingDurationWithPauses;
                    durationWithoutPauses = infoControl.RecordingDurationWithoutPauses;
                }
                if (AutoRecordEnabled)
                {
                    durationWithPauses = durationWithoutPauses;
                }

                string transactionPath = UserManager.GetUserWorkingEncryptedTransaction(FormUserObj.CurrentUser.UserID, CurrentTrackingNumber, FormUserObj.CurrentServer.ServerID).FullName;
                RecordingInfoEventArgs recordingArgs = new RecordingInfoEventArgs(CurrentTrackingNumber, string.Empty, transactionPath, durationWithPauses, durationWithoutPauses, false, null);
                RecordingData recordingData = BuildRecordingDataObject(recordingArgs);
                if (!Utility.CheckRecordingDataIsValid(recordingData) && !recordingControl.AutoRecordEnabled)
                {
                    MessageBox.Show(Utility.REQUIRED_FIELDS_MISSING);
                    return;
                }

                RecordingHelper recordingHelper = new RecordingHelper(this);
                recordingHelper.Save(new RecordingInfoEventArgs(CurrentTrackingNumber, Name, transactionPath, durationWithPauses, durationWithoutPauses, false, null), recordingData);
                ResetToRecordMode(false, string.Empty);
                LoadPreviousRecordingsAsynch();
                if (AutoRecordEnabled && !AutoRecordAutoSaveEnabled)
                {
                    recordingControl.StartAutoRecord();
                }
            }
            catch (Exception ex)
            {
                Utility.AddToDiagnosticsLog("ERROR Inside SaveSelected second half:" + ex.ToString());
            }
            Utility.AddToDiagnosticsLog("Finished SaveSelected method");
        }

        /// <summary>
        /// Reads each known standard field from its control into SavedValue and returns the same
        /// object it changed. MissingRequiredFields is set when a required field is empty; fields
        /// with other IDs keep their earlier values.
        /// </summary>
        private StandardFields SetStandardFieldSavedValues(StandardFields standardFields)
        {
            standardFields.MissingRequiredFields = false;
            Control indexingPanel = indexControl.Controls["indexingPanel"];

            foreach (StandardField field in standardFields.Fields)
            {
                switch (field.FieldID)
                {
                    case (int)StandardFieldEnum.PatientLastName:
                        field.SavedValue = indexingPanel.Controls.Find("patientLastNameTextBox", true)[0].Text;
                        if (field.Required && string.IsNullOrEmpty(field.SavedValue))
                        {
                            standardFields.MissingRequiredFields = true;
                        }
                        break;
                    case (int)StandardFieldEnum.PatientFirstName:
                        field.SavedValue = indexingPanel.Controls.Find("patientFirstNameTextBox", true)[0].Text;
                        if (field.Required && string.IsNullOrEmpty(field.SavedValue))
                        {
                            standardFields.MissingRequiredFields = true;
                        }
                        break;
                    case (int)StandardFieldEnum.AccountNumber:
                        field.SavedValue = indexingPanel.Controls.Find("accountNumberTextBox", true)[0].Text;
                        if (field.Required && string.IsNullOrEmpty(field.SavedValue))
                        {
                            standardFields.MissingRequiredFields = true;
                        }
                        break;
                    case (int)StandardFieldEnum.MedicalRecordNumber:
                        field.SavedValue = indexingPanel.Controls.Find("medicalRecordNumberTextBox", true)[0].Text;
                        if (field.Required && string.IsNullOrEmpty(field.SavedValue))
                        {
                            standardFields.MissingRequiredFields = true;
                        }
                        break;
                    case (int)StandardFieldEnum.DateOfBirth:
                        {
                            SmartDateTimePicker dateOfBirthPicker = (SmartDateTimePicker)indexingPanel.Controls.Find("dateOfBirth", true)[0];
                            // A date of birth later than tomorrow is replaced by now. A required
                            // date earlier than 1 January 1901 counts as missing, e.g. 1900-06-01.
                            if (Convert.ToDateTime(dateOfBirthPicker.Value) > DateTime.Now.AddDays(1d))
                            {
                                field.SavedValue = Convert.ToString(DateTime.Now);
                            }
                            else
                            {
                                field.SavedValue = Convert.ToString(dateOfBirthPicker.Value);
                            }
                            if (field.Required)
                            {
                                if (string.IsNullOrEmpty(field.SavedValue))
                                {
                                    standardFields.MissingRequiredFields = true;
                                }
                                else if (DateTime.Parse(field.SavedValue) < new DateTime(1901, 1, 1))
                                {
                                    standardFields.MissingRequiredFields = true;
                                }
                            }
                        }
                        break;
                    case (int)StandardFieldEnum.Payer:
                        // SelectedItem is used, so with no item selected the payer saves as an
                        // empty string.
                        field.SavedValue = Convert.ToString(((ComboBox)indexingPanel.Controls.Find("payerComboBox", true)[0]).SelectedItem);
                        if (field.Required && string.IsNullOrEmpty(field.SavedValue))
                        {
                            standardFields.MissingRequiredFields = true;
                        }
                        break;
                    case (int)StandardFieldEnum.PatientInsuranceID:
                        field.SavedValue = indexingPanel.Controls.Find("insuranceIDTextBox", true)[0].Text;
                        if (field.Required && string.IsNullOrEmpty(field.SavedValue))
                        {
                            standardFields.MissingRequiredFields = true;
                        }
                        break;
                    case (int)StandardFieldEnum.AdmitDate:
                        field.SavedValue = Convert.ToString(((SmartDateTimePicker)indexingPanel.Controls.Find("admitDate", true)[0]).Value);
                        if (field.Required && string.IsNullOrEmpty(field.SavedValue))
                        {
                            standardFields.MissingRequiredFields = true;
                        }
                        break;
                }
            }
            return standardFields;
        }

        /// <summary>
        /// Runs LoadRecordings on a worker thread, as loadPreviousRecordingsDataWorker_DoWork does.
        /// </summary>
        private void quickSaveWorker_DoWork(object sender, DoWorkEventArgs e)
        {
            LoadRecordings();
        }

        /// <summary>
        /// Rebuilds the list unless the worker failed.
        /// </summary>
        private void quickSaveWorker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            if (e.Error != null)
            {
                MessageBox.Show(string.Format("An error occurred: {0}", e.Error.Message), Utility.APPLICATION_NAME);
                return;
            }
            RefreshRecordingsListFromCollection();
        }

        /// <summary>
        /// Shows a message and does nothing while recording. Otherwise it saves the data file. When
        /// the patient name changed, it rebuilds the list synchronously on the UI thread so the row
        /// shows the new name, then clears the flag and returns to record mode.
        /// </summary>
        private void recordingInfoControl_QuickSave(object sender, EventArgs e)
        {
            if (recordingControl.CurrentRecordingState != RecordingStateEnum.Stopped)
            {
                MessageBox.Show("Cannot view previous recording while you are currently Recording. Press the Stop button in order to view.", Utility.APPLICATION_NAME);
                return;
            }
            QuickSaveToFile();
            if (PatientNameChanged)
            {
                LoadRecordings();
                RefreshRecordingsListFromCollection();
                PatientNameChanged = false;
                ResetToRecordMode(false, string.Empty);
            }
        }

        /// <summary>
        /// Does nothing without a tracking number. Otherwise it builds RecordingData from the form
        /// and this form's durations, serializes and encrypts it, and overwrites the recording's
        /// data file. With no file path given, BuildRecordingDataObject keeps CreatedDate at now,
        /// so each quick save updates it. Failures are only logged, so callers can't tell.
        /// </summary>
        public void QuickSaveToFile()
        {
            try
            {
                if (!string.IsNullOrEmpty(CurrentTrackingNumber))
                {
                    RecordingInfoEventArgs recordingArgs = new RecordingInfoEventArgs(CurrentTrackingNumber, string.Empty, string.Empty, RecordingDurationWithPauses, RecordingDurationWithoutPauses, false, null);
                    RecordingData recordingData = BuildRecordingDataObject(recordingArgs);
                    if (string.IsNullOrEmpty(recordingData.TransactionType))
                    {
                        recordingData.TransactionType = "AV";
                    }
                    FileInfo dataFile = UserManager.GetUserWorkingEncryptedData(FormUserObj.CurrentUser.UserID, recordingData.TrackNo, recordingData.ServerID);
                    FileHelper.WriteBinaryToFile(Encryption.EncryptBytes(Encryption.SerializeObject(recordingData)), dataFile.FullName);
                    Utility.AddToDiagnosticsLog("Finished QuickSaveToFile method for file:" + dataFile.FullName);
                }
            }
            catch (Exception ex)
            {
                Utility.AddToDiagnosticsLog("ERROR Inside QuickSaveToFile():" + ex.ToString());
            }
        }

        /// <summary>
        /// Opens the notification view for the current recording, prefilled from its data file when
        /// one exists, else empty.
        /// </summary>
        private void notifyLinkLabel_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            bottomControlsPanel.Controls.Clear();
            notificationControl.Reset();
            notificationControl.CurrentUser = FormUserObj.CurrentUser;
            notificationControl.CurrentServer = FormUserObj.CurrentServer;

            RecordingData recordingData = null;
            FileInfo dataFile = UserManager.GetUserWorkingEncryptedData(FormUserObj.CurrentUser.UserID, CurrentTrackingNumber, FormUserObj.CurrentServer.ServerID);
            if (dataFile.Exists)
            {
                recordingData = (RecordingData)Utility.GetObjectFromFile(dataFile.FullName);
            }
            if (recordingData != null)
            {
                notificationControl.LoadControl((string[])recordingData.NotificationItems, recordingData.NotificationMessage);
            }
            else
            {
                notificationControl.LoadControl(null, string.Empty);
            }
            bottomControlsPanel.Controls.Add(notificationControl);
        }

        /// <summary>
        /// Returns to indexing once notifications are chosen; they are read from the control the
        /// next time the data is built.
        /// </summary>
        private void NotificationsSelected(object sender, EventArgs e)
        {
            bottomControlsPanel.Controls.Clear();
            bottomControlsPanel.Controls.Add(indexControl);
        }

        private void InitiateRecording(object sender, EventArgs e)
        {
            InitiateRecordingWork();
        }

        /// <summary>
        /// Returns to record mode first, then starts auto-record when it is on, or a manual
        /// recording otherwise.
        /// </summary>
        private void InitiateRecordingWork()
        {
            ResetToRecordMode(false, string.Empty);
            if (AutoRecordEnabled)
            {
                recordingControl.StartAutoRecord();
                return;
            }
            recordingControl.Record();
        }

        /// <summary>
        /// The player reports the loaded file's duration, which becomes the duration without pauses
        /// saved next.
        /// </summary>
        private void playbackControl_SoundLoaded(object sender, SoundLoadedEventArgs e)
        {
            RecordingDurationWithoutPauses = e.SoundDuration;
        }

        /// <summary>
        /// Ctrl+R records, Ctrl+O stops, Ctrl+P pauses, Ctrl+M plays the message and Ctrl+F
        /// searches. Enter searches unless the indexing control's active child is exactly a
        /// ComboBox, so Enter in a combo keeps its own meaning; a subclass of ComboBox doesn't
        /// match this type check.
        /// </summary>
        private void TraceVoiceMain_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.Control)
            {
                switch (e.KeyCode)
                {
                    case Keys.R:
                        recordingControl.Record();
                        e.Handled = true;
                        break;
                    case Keys.O:
                        recordingControl.StopRecording();
                        e.Handled = true;
                        break;
                    case Keys.P:
                        recordingControl.PushPause();
                        e.Handled = true;
                        break;
                    case Keys.M:
                        recordingControl.PlayMessage();
                        e.Handled = true;
                        break;
                    case Keys.F:
                        DoSearch();
                        e.Handled = true;
                        break;
                }
            }
            else if (e.KeyCode == Keys.Return && (indexControl.ActiveControl == null || indexControl.ActiveControl.GetType() != typeof(ComboBox)))
            {
                DoSearch();
                e.Handled = true;
            }
        }

        /// <summary>
        /// Opens the recording's server page in the browser; the tracking number is escaped, and
        /// null becomes empty.
        /// </summary>
        private void noRecordingLabel_Click(object sender, EventArgs e)
        {
            System.Diagnostics.Process.Start("http://" + FormUserObj.CurrentServer.MachineName + "/trackerdotnet/transactions/display.aspx?trackingnumber=" + Uri.EscapeDataString(CurrentTrackingNumber ?? string.Empty));
        }

        /// <summary>
        /// Returns to record mode in append mode with the chosen tracking number and loads that
        /// recording's data on a worker so its fields come back. It then starts recording onto the
        /// same tracking number.
        /// </summary>
        private void playbackControl_InitiateAppend(object sender, RecordingInfoEventArgs e)
        {
            ResetToRecordMode(true, e.TrackingNumber);
            BackgroundWorker loadRecordingDataWorker = new BackgroundWorker { WorkerSupportsCancellation = false };
            loadRecordingDataWorker.DoWork += new DoWorkEventHandler(loadRecordingDataWorker_DoWork);
            loadRecordingDataWorker.RunWorkerCompleted += new RunWorkerCompletedEventHandler(loadRecordingDataWorker_RunWorkerCompleted);
            loadRecordingDataWorker.RunWorkerAsync(e);
            recordingControl.TrackingNumber = e.TrackingNumber;
            recordingControl.Record();
        }

        /// <summary>
        /// Handles the two loads of the append sequence. In step 1 it switches to step 2, changes
        /// the editor's loading mode and loads the second file, warning but still trying when that
        /// file is missing. In step 2 it deletes the second file and exports the merged sound. Both
        /// calls repeat while they return -110, pumping messages between attempts, and any other
        /// nonzero load code is reported. With neither flag set, nothing happens.
        /// </summary>
        private void audioSoundEditor1_SoundLoadingDone(object sender, AudioSoundEditor.SoundLoadingDoneEventArgs e)
        {
            Logging.AddToDiagnosticLog("Entered audioSoundEditor1_SoundLoadingDone method");
            try
            {
                int errorCode;
                if (IsAppendingLoadingStep1Value)
                {
                    IsAppendingLoadingStep1Value = false;
                    IsAppendingLoadingStep2Value = true;
                    audioSoundEditor1.SetLoadingMode((AudioSoundEditor.enumLoadingModes)1);
                    if (!File.Exists(AppendSecondFilePath))
                    {
                        MessageBox.Show("File " + AppendSecondFilePath + " not found. Cannot append!");
                    }
                    do
                    {
                        Application.DoEvents();
                        errorCode = (int)audioSoundEditor1.LoadSound(AppendSecondFilePath);
                        Logging.AddToDiagnosticLog("Inside  audioSoundEditor1_SoundLoadingDone IsAppendingLoadingStep1Value:" + Convert.ToString(IsAppendingLoadingStep1Value) + " AppendSecondFilePath:" + AppendSecondFilePath + " loaded errorCode:" + Convert.ToString(errorCode));
                    }
                    while (errorCode == -110);

                    if (errorCode != 0)
                    {
                        MessageBox.Show("Failed to append recording " + AppendSecondFilePath + ": " + audioSoundEditor1.LastError.ToString(), Utility.APPLICATION_NAME);
                    }
                    Utility.AddToDiagnosticsLog("Inside  audioSoundEditor1_SoundLoadingDone IsAppendingLoadingStep1 errorCode part 2:" + Convert.ToString(errorCode));
                    return;
                }

                if (IsAppendingLoadingStep2Value)
                {
                    File.Delete(AppendSecondFilePath);
                    do
                    {
                        audioSoundEditor1.EncodeFormats.FormatToUse = (AudioSoundEditor.enumEncodingFormats)3;
                        audioSoundEditor1.EncodeFormats.WMA.EncodeMode = (AudioSoundEditor.enumWmaEncodeModes)5;
                        Logging.AddToDiagnosticLog("Inside  audioSoundEditor1_SoundLoadingDone TRACE audioSoundEditor1.GetFrequency():" + audioSoundEditor1.GetFrequency().ToString());
                        Logging.AddToDiagnosticLog("Inside  audioSoundEditor1_SoundLoadingDone TRACE audioSoundEditor1.GetChannels():" + audioSoundEditor1.GetChannels().ToString());
                        Logging.AddToDiagnosticLog("Inside  audioSoundEditor1_SoundLoadingDone TRACE AppendFirstFilePath:" + AppendFirstFilePath);
                        Application.DoEvents();

                        // AppendMode 0 exports over the first file; above 0 it exports beside it,
                        // e.g. "a.wma" to "a_final.wma".
                        int appendExportMode = new SettingsManager(SettingsManager.AppSettingsPath).GetSetting(UserSettingsEnum.AppendMode.ToString(), 0);
                        string exportPath = AppendFirstFilePath;
                        if (appendExportMode > 0)
                        {
                            exportPath = AppendFirstFilePath.Replace(".wma", "_final.wma");
                        }
                        errorCode = (int)audioSoundEditor1.ExportToFile(audioSoundEditor1.GetFrequency(), audioSoundEditor1.GetChannels(), 0, 0, -1, exportPath);
                        Logging.AddToDiagnosticLog("Inside  audioSoundEditor1_SoundLoadingDone IsAppendingLoadingStep2 errorCode:" + Convert.ToString(errorCode));
                    }
                    while (errorCode == -110);

                    // Both flags are cleared after the export call returns, so a later load isn't
                    // taken as part of an append.
                    IsAppendingLoadingStep1Value = false;
                    IsAppendingLoadingStep2Value = false;
                }
            }
            catch (Exception ex)
            {
                Logging.AddToDiagnosticLog("ERROR inside audioSoundEditor1_SoundLoadingDone ERROR:" + ex.Message);
            }
            Logging.AddToDiagnosticLog("Finished audioSoundEditor1_SoundLoadingDone method");
        }

        /// <summary>
        /// Runs after the merged export. It encrypts the result under the first file's name with
        /// ".enc", uploads it, deletes the plain first file, and returns to record mode with a
        /// reloaded list. Errors are only logged.
        /// </summary>
        private void audioSoundEditor1_SoundExportDone(object sender, AudioSoundEditor.SoundExportDoneEventArgs e)
        {
            Logging.AddToDiagnosticLog("Entered audioSoundEditor1_SoundExportDone method");
            try
            {
                int appendExportMode = new SettingsManager(SettingsManager.AppSettingsPath).GetSetting(UserSettingsEnum.AppendMode.ToString(), 0);
                // Replaces the last extension, e.g. "a.wma" gives "a.enc". For a path without a
                // dot, LastIndexOf returns -1 and Substring throws.
                string encryptedPath = AppendFirstFilePath.Substring(0, AppendFirstFilePath.LastIndexOf(".")) + ".enc";
                // Modes above 0 encrypt the "_final" file, and only if the first file still
                // exists; mode 2 first deletes the first file and the old .enc. Mode 0 encrypts
                // the first file, which the export overwrote.
                if (appendExportMode > 0)
                {
                    if (File.Exists(AppendFirstFilePath))
                    {
                        if (appendExportMode == 2)
                        {
                            File.Delete(AppendFirstFilePath);
                            File.Delete(encryptedPath);
                        }
                        Encryption.EncryptFile(AppendFirstFilePath.Replace(".wma", "_final.wma"), encryptedPath);
                    }
                }
                else
                {
                    Encryption.EncryptFile(AppendFirstFilePath, encryptedPath);
                }

                RecordingHelper recordingHelper = new RecordingHelper(this);
                recordingHelper.FtpFile(encryptedPath);
                if (File.Exists(AppendFirstFilePath))
                {
                    File.Delete(AppendFirstFilePath);
                }
                ResetToRecordMode(false, string.Empty);
                LoadPreviousRecordingsAsynch();
            }
            catch (Exception ex)
            {
                Logging.AddToDiagnosticLog("ERROR inside audioSoundEditor1_SoundExportDone ERROR:" + ex.Message);
            }
            Logging.AddToDiagnosticLog("Finished audioSoundEditor1_SoundExportDone method");
        }

        /// <summary>
        /// Reapplies the saved view mode, reading 0 when the setting is unset; a value matching no
        /// mode gives full view.
        /// </summary>
        private void RestoreState()
        {
            switch (new SettingsManager(SettingsManager.AppSettingsPath).GetSetting(ApplicationSettingsEnum.ViewMode.ToString(), 0))
            {
                case (int)ViewMode.FullMode:
                    SetViewMode(ViewMode.FullMode);
                    break;
                case (int)ViewMode.IndexingMode:
                    SetViewMode(ViewMode.IndexingMode);
                    break;
                case (int)ViewMode.MiniMode:
                    SetViewMode(ViewMode.MiniMode);
                    break;
                default:
                    SetViewMode(ViewMode.FullMode);
                    break;
            }
        }

        /// <summary>
        /// Close runs the FormClosing rules, so auto-record can refuse it.
        /// </summary>
        private void radMenuItemExit_Click(object sender, EventArgs e)
        {
            Close();
        }

        private void radMenuItemSettings_Click(object sender, EventArgs e)
        {
            TraceVoiceSettings.TraceVoiceSettings settingsForm = new TraceVoiceSettings.TraceVoiceSettings();
            settingsForm.ShowDialog();
        }

        private void radMenuItemViewMini_Click(object sender, EventArgs e)
        {
            SetViewMode(ViewMode.MiniMode);
        }

        private void radMenuItemViewIndexing_Click(object sender, EventArgs e)
        {
            SetViewMode(ViewMode.IndexingMode);
        }

        private void radMenuItemViewFull_Click(object sender, EventArgs e)
        {
            SetViewMode(ViewMode.FullMode);
        }

        /// <summary>
        /// Opens a non-modal window given the current user.
        /// </summary>
        private void radMenuItemTellUs_Click(object sender, EventArgs e)
        {
            WebViewForm webViewForm = new WebViewForm { CurrentUser = FormUserObj.CurrentUser };
            webViewForm.Show();
            webViewForm.Visible = true;
        }

        /// <summary>
        /// Exports the recent recordings fetched for this user; a failed fetch passes null to
        /// ExportCalls.
        /// </summary>
        private void radMenuItemExport_Click(object sender, EventArgs e)
        {
            try
            {
                Utility.ExportCalls(GetRecordingsDataSet(TransactionType, NumberOfItemsToFetch, FormUserObj.CurrentUser.UserID));
            }
            catch (Exception ex)
            {
                Utility.AddToDiagnosticsLog("ERROR Inside radMenuItemExport_Click method:" + ex.ToString());
                MessageBox.Show("An error occurred:" + ex.Message);
            }
        }

        private void radMenuItemAbout_Click(object sender, EventArgs e)
        {
            AboutForm aboutForm = new AboutForm();
            aboutForm.ShowDialog();
        }

        /// <summary>
        /// Refused while recording. After confirmation it shows the loading view with a saving
        /// text, snapshots the rows on the UI thread and saves them on a worker.
        /// </summary>
        private void radMenuItemSaveAll_Click(object sender, EventArgs e)
        {
            Utility.AddToDiagnosticsLog("Inside radMenuItemSaveAll_Click method");
            try
            {
                if (recordingControl.CurrentRecordingState != RecordingStateEnum.Stopped)
                {
                    MessageBox.Show("Cannot save all while you are currently Recording. Press the Stop button first in order to save all.", Utility.APPLICATION_NAME);
                    return;
                }
                if (MessageBox.Show("Are you sure you wish to save all unsaved recordings?", "Confirm Save All", MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                {
                    bottomControlsPanel.Controls.Clear();
                    loadingControl.SetLoadingLabelText("Saving In Progress...");
                    bottomControlsPanel.Controls.Add(loadingControl);

                    List<RecordingInfoEventArgs> recordingsToSave = BuildSaveAllRecordingList();
                    BackgroundWorker saveAllWorker = new BackgroundWorker { WorkerSupportsCancellation = false };
                    saveAllWorker.DoWork += new DoWorkEventHandler(saveAllWorker_DoWork);
                    saveAllWorker.RunWorkerCompleted += new RunWorkerCompletedEventHandler(saveAllWorker_RunWorkerCompleted);
                    saveAllWorker.RunWorkerAsync(recordingsToSave);
                }
            }
            catch (Exception ex)
            {
                Utility.AddToDiagnosticsLog("ERROR Inside radMenuItemSaveAll_Click method:" + ex.ToString());
                MessageBox.Show("An error occurred:" + ex.Message);
            }
            Utility.AddToDiagnosticsLog("Finished radMenuItemSaveAll_Click method");
        }

        /// <summary>
        /// Copies what the worker needs from the rows on the UI thread: tracking number, path and
        /// saved state. Durations are left empty, and the worker reads them from each data file.
        /// </summary>
        private List<RecordingInfoEventArgs> BuildSaveAllRecordingList()
        {
            List<RecordingInfoEventArgs> recordingsToSave = new List<RecordingInfoEventArgs>();
            foreach (RecordingInfoControl infoControl in stackPanelRecordings.Controls.OfType<RecordingInfoControl>())
            {
                recordingsToSave.Add(new RecordingInfoEventArgs(infoControl.TrackingNumber, string.Empty, infoControl.RecordingFilePath, string.Empty, string.Empty, false, null) { IsSaved = infoControl.IsSaved });
            }
            return recordingsToSave;
        }

        /// <summary>
        /// For each unsaved row with a data file, it saves the row when the data is valid, or
        /// regardless of validity when auto-record is on without auto-save; an empty Duration
        /// becomes "00:00:00". Invalid rows set the result to true, while rows without a data file
        /// are skipped and not counted. An exception stops the loop and leaves Result null, which
        /// the completion handler reads as everything saved.
        /// </summary>
        private void saveAllWorker_DoWork(object sender, DoWorkEventArgs e)
        {
            try
            {
                List<RecordingInfoEventArgs> recordingsToSave = (List<RecordingInfoEventArgs>)e.Argument;
                bool someNotSaved = false;
                RecordingHelper recordingHelper = new RecordingHelper(this);

                foreach (RecordingInfoEventArgs recordingArgs in recordingsToSave)
                {
                    if (!recordingArgs.IsSaved)
                    {
                        RecordingData recordingData = null;
                        FileInfo dataFile = UserManager.GetUserWorkingEncryptedData(FormUserObj.CurrentUser.UserID, recordingArgs.TrackingNumber, FormUserObj.CurrentServer.ServerID);
                        if (dataFile.Exists)
                        {
                            recordingData = (RecordingData)Utility.GetObjectFromFile(dataFile.FullName);
                            // && binds tighter than ||, so this reads: valid data, or auto-record
                            // on with auto-save off.
                            if (Utility.CheckRecordingDataIsValid(recordingData) || recordingControl.AutoRecordEnabled && !recordingControl.AutoRecordAutoSaveEnabled)
                            {
                                if (string.IsNullOrEmpty(recordingData.Duration))
                                {
                                    recordingData.Duration = "00:00:00";
                                }
                                RecordingInfoEventArgs saveArgs = new RecordingInfoEventArgs(recordingArgs.TrackingNumber, Name, recordingArgs.FileFullNameAndPath, recordingData.DurationWithPauses, recordingData.Duration, false, null);
                                recordingHelper.Save(saveArgs, recordingData);
                            }
                            else
                            {
                                someNotSaved = true;
                            }
                        }
                    }
                }
                e.Result = someNotSaved;
            }
            catch (Exception ex)
            {
                Utility.AddToDiagnosticsLog("ERROR Inside saveAllWorker_DoWork method:" + ex.ToString());
            }
        }

        /// <summary>
        /// Returns to record mode, reloads the list and restores the loading text for later loads.
        /// It warns when some rows were invalid and restarts auto-record when it is on without
        /// auto-save.
        /// </summary>
        private void saveAllWorker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            if (e.Error != null)
            {
                MessageBox.Show(string.Format("An error occurred in saveAllWorker_RunWorkerCompleted: {0}", e.Error.Message), Utility.APPLICATION_NAME);
                Utility.AddToDiagnosticsLog("ERROR in saveAllWorker_RunWorkerCompleted:" + e.Error.Message);
                return;
            }

            bottomControlsPanel.Controls.Clear();
            bottomControlsPanel.Controls.Add(loadingControl);
            ResetToRecordMode(false, string.Empty);
            LoadPreviousRecordingsAsynch();
            loadingControl.SetLoadingLabelText("Loading Please Wait...");

            if (e.Result != null && e.Result.ToString().ToBool())
            {
                MessageBox.Show("Some recordings could not be saved possibly due to required fields missing data");
            }
            if (AutoRecordEnabled && !AutoRecordAutoSaveEnabled)
            {
                recordingControl.StartAutoRecord();
            }
        }

        private void radMenuItemPhone_Click(object sender, EventArgs e)
        {
            ResetRecordingToPhone();
        }

        /// <summary>
        /// Works only while stopped. It saves and applies the configured telephone device name, or
        /// "USB_P2PC" when none is configured, then resets the audio and checks the phone item.
        /// </summary>
        private void ResetRecordingToPhone()
        {
            if (recordingControl.CurrentRecordingState == RecordingStateEnum.Stopped)
            {
                string deviceName = Convert.ToString(ConfigurationManager.AppSettings["USBTelephoneDeviceName"]);
                if (string.IsNullOrEmpty(deviceName))
                {
                    deviceName = "USB_P2PC";
                }
                new SettingsManager(SettingsManager.AppSettingsPath).SaveSetting(UserSettingsEnum.RecordingSource.ToString(), deviceName);
                recordingControl.RecordingDeviceProductName = deviceName;
                recordingControl.ResetAudio();
                SetRecordingSourceMenuItemChecked(radMenuItemPhone);
            }
        }

        /// <summary>
        /// Same as ResetRecordingToPhone, for the microphone, but with no fallback name.
        /// </summary>
        private void radMenuItemMicrophone_Click(object sender, EventArgs e)
        {
            if (recordingControl.CurrentRecordingState == RecordingStateEnum.Stopped)
            {
                string deviceName = Convert.ToString(ConfigurationManager.AppSettings["USBMicrophoneDeviceName"]);
                new SettingsManager(SettingsManager.AppSettingsPath).SaveSetting(UserSettingsEnum.RecordingSource.ToString(), deviceName);
                recordingControl.RecordingDeviceProductName = deviceName;
                recordingControl.ResetAudio();
                SetRecordingSourceMenuItemChecked(radMenuItemMicrophone);
            }
        }

        private void SetRecordingSourceMenuItemChecked(RadMenuItem selectedRadMenuItem)
        {
            radMenuItemPhone.IsChecked = false;
            radMenuItemMicrophone.IsChecked = false;
            selectedRadMenuItem.IsChecked = true;
        }

        /// <summary>
        /// The arguments are compared in reverse, so the newer file sorts first; equal times give
        /// 0.
        /// </summary>
        public int CompareFileByDate(FileSystemInfo f1, FileSystemInfo f2)
        {
            return DateTime.Compare(f2.CreationTime, f1.CreationTime);
        }

        /// <summary>
        /// Clears the selection, reloads the field definitions, puts the recorder on top with its
        /// append flag and sets the tracking number. An empty value clears it, while append mode
        /// passes the recording being extended.
        /// </summary>
        private void ResetToRecordMode(bool isAppendMode, string trackingNumberAppendingTo)
        {
            ClearAll();
            LoadIndexingControls();
            topControlsPanel.Controls.Clear();
            recordingControl.isAppending = isAppendMode;
            topControlsPanel.Controls.Add(recordingControl);
            SetTrackingNumber(trackingNumberAppendingTo);
        }

        /// <summary>
        /// Resets every row to its saved or not-saved look and hides its action icons, then resets
        /// the indexing panel, its data and comment, the search link and the notifications. A row's
        /// status is found by matching its link text to a track number. Offline rows show
        /// "Pending_" text, match nothing and count as unsaved, as does any row missing from
        /// recordings.
        /// </summary>
        private void ClearAll()
        {
            foreach (Control control in stackPanelRecordings.Controls)
            {
                if (control is RecordingInfoControl)
                {
                    RecordingInfoControl infoControl = control as RecordingInfoControl;
                    LinkLabel trackingNumberLink = (LinkLabel)control.Controls["infoPanel"].Controls["trackingNumberLink"];

                    RecordingStatusEnum status = RecordingStatusEnum.Unsaved;
                    IEnumerable<RecordingInfo> matchingRecordings = recordings.Where(r => r.TrackNo == trackingNumberLink.Text);
                    if (matchingRecordings.Any())
                    {
                        status = matchingRecordings.First().Status;
                    }

                    RadPanel infoPanel = (RadPanel)control.Controls["infoPanel"];
                    if (status != RecordingStatusEnum.Saved)
                    {
                        infoPanel.BackColor = unsavedBackgroundColor;
                        infoControl.SetStatusText(NOT_SAVED_STATUS_TEXT);
                    }
                    else
                    {
                        infoPanel.BackColor = savedBackgroundColor;
                        infoControl.SetStatusText(SAVED_STATUS_TEXT);
                    }

                    ((PictureBox)infoPanel.Controls["deletePictureBox"]).Visible = false;
                    ((PictureBox)infoPanel.Controls["saveFinalPictureBox"]).Visible = false;
                    ((PictureBox)infoPanel.Controls["saveLocalPictureBox"]).Visible = false;
                }
            }

            ((Panel)indexControl.Controls["indexingPanel"]).BackColor = savedBackgroundColor;
            indexControl.CurrentRecordingData = null;
            indexControl.Comment = string.Empty;
            searchLinkLabel.Text = "Search";
            notificationControl.Reset();
        }

        /// <summary>
        /// Builds the data for the current form: visit IDs, user, server, the indexing control's
        /// field lists (changed in place below), durations and comment. The creation date is the
        /// file's creation time when that can be read, and now otherwise. The transaction type is
        /// always "AV"; the sub-type is set only when a recording source is configured.
        /// </summary>
        private RecordingData BuildRecordingDataObject(RecordingInfoEventArgs e)
        {
            Control indexingPanel = indexControl.Controls["indexingPanel"];
            RecordingData recordingData = new RecordingData();

            recordingData.TrackNo = e.TrackingNumber;
            recordingData.HL7VisitID = indexingPanel.Controls["hl7VisitIDTextBox"].Text;
            recordingData.VisitID = indexingPanel.Controls["visitIDTextBox"].Text;
            recordingData.UserID = FormUserObj.CurrentUser.UserID;
            recordingData.UserHomeTeam = FormUserObj.CurrentUser.HomeTeam;
            recordingData.ServerID = FormUserObj.CurrentServer.ServerID;
            recordingData.StandardFieldsList = indexControl.FormStandardFields;
            recordingData.CustomFieldsList = indexControl.FormCustomFields;
            recordingData.CreatedDate = DateTime.Now;
            try
            {
                recordingData.CreatedDate = File.GetCreationTime(e.FileFullNameAndPath);
            }
            catch
            {
            }
            recordingData.Duration = e.RecordingDurationWithoutPauses;
            recordingData.DurationWithPauses = e.RecordingDurationWithPauses;
            recordingData.Comment = ((RadTextBox)indexingPanel.Controls.Find("commentsTextBox", true)[0]).Text;

            string recordingSource = new SettingsManager(SettingsManager.AppSettingsPath).GetSetting(UserSettingsEnum.RecordingSource.ToString(), string.Empty);
            Utility.AddToDiagnosticsLog("Inside recordingControl_RecordingCompleted recordingSource found to be:" + recordingSource);
            recordingData.TransactionType = "AV";
            recordingData.SubTransactionType = "";
            // An existing data file keeps its earlier sub-type. A new one gets "FF" when the
            // source isn't the telephone device and the phone item is unchecked, or when the
            // recorder fell back to input device zero; a phone recording keeps the empty sub-type.
            if (!string.IsNullOrEmpty(recordingSource))
            {
                FileInfo dataFile = UserManager.GetUserWorkingEncryptedData(FormUserObj.CurrentUser.UserID, e.TrackingNumber, FormUserObj.CurrentServer.ServerID);
                if (dataFile.Exists)
                {
                    RecordingData savedData = (RecordingData)Utility.GetObjectFromFile(dataFile.FullName);
                    recordingData.SubTransactionType = savedData.SubTransactionType;
                }
                else
                {
                    if (!recordingSource.ToLower().Contains(Convert.ToString(ConfigurationManager.AppSettings["USBTelephoneDeviceName"]).ToLower()) && !radMenuItemPhone.IsChecked)
                    {
                        recordingData.SubTransactionType = "FF";
                    }
                    if (recordingControl.AudioUtility.DefaultedToInputDeviceZero)
                    {
                        recordingData.SubTransactionType = "FF";
                    }
                }
            }

            recordingData.StandardFieldsList = SetStandardFieldSavedValues(recordingData.StandardFieldsList);
            recordingData.CustomFieldsList.MissingRequiredFields = false;

            foreach (CustomField field in recordingData.CustomFieldsList.Fields)
            {
                string fieldType = field.FieldType;
                if (fieldType == null)
                {
                    continue;
                }
                // Control names are the type plus the ID, e.g. type "T" with ID 12 looks up "T12".
                // Null types are skipped, and unknown types keep their old values.
                string controlName = field.FieldType + field.FieldID.ToString();

                switch (fieldType)
                {
                    case "B":
                        // Checked.ToString() is always "True" or "False", so a required checkbox
                        // never counts as missing.
                        field.SavedValue = ((CheckBox)indexingPanel.Controls.Find(controlName, true)[0]).Checked.ToString();
                        if (field.Required && string.IsNullOrEmpty(field.SavedValue))
                        {
                            recordingData.CustomFieldsList.MissingRequiredFields = true;
                        }
                        break;
                    // Date types follow the same rule as the date of birth: when required, an
                    // empty value or one before 1 January 1901 counts as missing.
                    case "D":
                    case "A":
                        field.SavedValue = Convert.ToString(((SmartDateTimePicker)indexingPanel.Controls.Find(controlName, true)[0]).Value);
                        if (field.Required)
                        {
                            if (string.IsNullOrEmpty(field.SavedValue))
                            {
                                recordingData.CustomFieldsList.MissingRequiredFields = true;
                            }
                            else if (DateTime.Parse(field.SavedValue) < new DateTime(1901, 1, 1))
                            {
                                recordingData.CustomFieldsList.MissingRequiredFields = true;
                            }
                        }
                        break;
                    case "S":
                        field.SavedValue = Convert.ToString(((ComboBox)indexingPanel.Controls.Find(controlName, true)[0]).SelectedItem);
                        if (field.Required && string.IsNullOrEmpty(field.SavedValue))
                        {
                            recordingData.CustomFieldsList.MissingRequiredFields = true;
                        }
                        break;
                    case "T":
                    case "N":
                        field.SavedValue = ((RadTextBox)indexingPanel.Controls.Find(controlName, true)[0]).Text;
                        if (field.Required && string.IsNullOrEmpty(field.SavedValue))
                        {
                            recordingData.CustomFieldsList.MissingRequiredFields = true;
                        }
                        break;
                }
            }

            // Notifications are copied only when the control lists at least one; otherwise the new
            // object keeps its defaults.
            if (notificationControl != null)
            {
                notificationControl.SetNotifications();
                if (notificationControl.NotificationsList != null && notificationControl.NotificationsList.Length != 0)
                {
                    recordingData.NotificationItems = notificationControl.NotificationsList;
                    recordingData.NotificationMessage = notificationControl.NotificationMessage;
                    Utility.AddToDiagnosticsLog("Inside BuildRecordingDataObject NOTIFICATION ITEMS FOUND AND SET");
                }
            }
            return recordingData;
        }

        /// <summary>
        /// Stores the full number in CurrentTrackingNumber but shows at most its first 15
        /// characters after "TN: ", so a 20-character number shows its first 15. Empty clears the
        /// label. The value must not be null, because Length is read before the empty check. The
        /// label click copies the shown text, so it copies at most those 15 characters.
        /// </summary>
        private void SetTrackingNumber(string trackingNumber)
        {
            trackingNumberLabel.Text = string.Empty;
            CurrentTrackingNumber = trackingNumber;
            if (trackingNumber.Length > 15)
            {
                trackingNumber = trackingNumber.Substring(0, 15);
            }
            if (!string.IsNullOrEmpty(trackingNumber))
            {
                trackingNumberLabel.Text = "TN: " + trackingNumber;
            }
            Utility.AddToDiagnosticsLog("Finished SetTrackingNumber method trackingNumber set to:" + trackingNumber);
        }

        /// <summary>
        /// Runs on close. It encrypts any plain .wma in the working folder that has no .enc, except
        /// names containing "Append", and deletes every .wma. It then archives the files of rows
        /// saved to the server, archives the files of data saved to the server in auto-save mode,
        /// purges old shared archive files, and finally archives stray transaction files.
        /// </summary>
        private void FileCleanup()
        {
            foreach (FileInfo audioFile in UserManager.GetUserWorkingFolder(FormUserObj.CurrentUser.UserID).GetFiles("*.wma"))
            {
                if (!audioFile.Name.Contains("Append") && !File.Exists(audioFile.FullName.Replace(".wma", ".enc")))
                {
                    Encryption.EncryptFile(audioFile.FullName, audioFile.FullName.Replace(".wma", ".enc"));
                }
                File.Delete(audioFile.FullName);
            }

            // The auto-save archiving and the archive purge sit inside this per-row loop, so they
            // run once per panel control and not at all when the panel is empty. An error skips
            // the rest of that control's pass.
            foreach (Control control in stackPanelRecordings.Controls)
            {
                try
                {
                    RecordingInfoControl infoControl = control as RecordingInfoControl;
                    if (infoControl != null && infoControl.IsSaved)
                    {
                        foreach (FileInfo savedFile in UserManager.GetUserWorkingFolder(FormUserObj.CurrentUser.UserID).GetFiles(infoControl.TrackingNumber + "_*"))
                        {
                            try
                            {
                                savedFile.MoveTo(Path.Combine(UserManager.GetUserArchiveFolder(FormUserObj.CurrentUser.UserID).FullName, savedFile.Name));
                            }
                            catch (Exception ex)
                            {
                                Utility.AddToDiagnosticsLog("ERROR Inside FileCleanup while attempting to delete file " + savedFile.FullName + ":" + ex.Message);
                            }
                        }
                    }

                    if (recordingControl.AutoRecordEnabled && recordingControl.AutoRecordAutoSaveEnabled)
                    {
                        foreach (FileSystemInfo dataFile in UserManager.GetUserWorkingEncryptedDataFiles(FormUserObj.CurrentUser.UserID, FormUserObj.CurrentServer.ServerID))
                        {
                            RecordingData recordingData = null;
                            using (FileStream fileStream = File.Open(dataFile.FullName, FileMode.Open, FileAccess.Read))
                            {
                                using (CryptoStream cryptoStream = new CryptoStream(fileStream, Encryption.GetKey().CreateDecryptor(), CryptoStreamMode.Read))
                                {
                                    recordingData = (RecordingData)new BinaryFormatter().Deserialize(cryptoStream);
                                }
                                fileStream.Close();
                            }

                            if (recordingData.SavedToServer)
                            {
                                // Files are grouped by the name part before the first underscore;
                                // for example, a data file "123_data.enc" moves every "123_*"
                                // file.
                                foreach (FileInfo relatedFile in UserManager.GetUserWorkingFolder(FormUserObj.CurrentUser.UserID).GetFiles(dataFile.Name.Substring(0, dataFile.Name.IndexOf("_")) + "_*"))
                                {
                                    try
                                    {
                                        relatedFile.MoveTo(Path.Combine(UserManager.GetUserArchiveFolder(FormUserObj.CurrentUser.UserID).FullName, relatedFile.Name));
                                    }
                                    catch (Exception ex)
                                    {
                                        Utility.AddToDiagnosticsLog("ERROR Inside FileCleanup while attempting to delete file " + relatedFile.FullName + ":" + ex.Message);
                                    }
                                }
                            }
                        }
                    }

                    foreach (FileInfo archivedFile in Utility.ArchiveDirectory.GetFiles())
                    {
                        // Purges files created more than 25 days ago from the shared archive
                        // directory, not the user's archive.
                        if (archivedFile.CreationTime < DateTime.Now.AddDays(-25d))
                        {
                            archivedFile.Delete();
                        }
                    }
                }
                catch
                {
                }
            }
            ProcessStrandedFiles();
        }

        private void TraceVoiceMain_Shown(object sender, EventArgs e)
        {
            Utility.AddToDiagnosticsLog("Inside TraceVoiceMain_Shown");
        }

        /// <summary>
        /// Returns to record mode with no tracking number.
        /// </summary>
        private void radMenuToolsReset_Click(object sender, EventArgs e)
        {
            ResetToRecordMode(false, string.Empty);
        }

        /// <summary>
        /// Clears the visit ID boxes directly and lets the indexing control reset its other fields.
        /// </summary>
        private void removeIndexedPatient_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            indexControl.Controls["indexingPanel"].Controls["hl7VisitIDTextBox"].Text = string.Empty;
            indexControl.Controls["indexingPanel"].Controls["visitIDTextBox"].Text = string.Empty;
            indexControl.ResetFields();
        }

        /// <summary>
        /// Sends the diagnostics log, the settings file and the trace log, each only if present;
        /// the success message appears even when none of them existed.
        /// </summary>
        private void radMenuItemSendLogs_Click(object sender, EventArgs e)
        {
            try
            {
                string diagnosticsPath = Path.Combine(SettingsManager.AppDirectory.FullName, "diagnostics.txt");
                string settingsPath = SettingsManager.AppSettingsPath;
                string traceLogPath = Path.Combine(Application.StartupPath, "trace.log");
                if (File.Exists(diagnosticsPath))
                {
                    Utility.SendFileToServer(diagnosticsPath, FormUserObj);
                }
                if (File.Exists(settingsPath))
                {
                    Utility.SendFileToServer(settingsPath, FormUserObj);
                }
                if (File.Exists(traceLogPath))
                {
                    Utility.SendFileToServer(traceLogPath, FormUserObj);
                }
                MessageBox.Show("Trace diagnostic logs successfully sent to server");
            }
            catch (Exception ex)
            {
                Utility.AddToDiagnosticsLog("TRACESETTINGS FORM Error Inside radMenuItemSendLogs_Click:" + ex.Message);
                MessageBox.Show("An error occurred:" + ex.Message);
            }
        }

        /// <summary>
        /// Copies the number without the "TN:" prefix.
        /// </summary>
        private void trackingNumberLabel_Click(object sender, EventArgs e)
        {
            if (!string.IsNullOrEmpty(trackingNumberLabel.Text) && trackingNumberLabel.Text.StartsWith("TN:"))
            {
                Clipboard.SetText(trackingNumberLabel.Text.Replace("TN:", string.Empty).Trim());
            }
        }

        /// <summary>
        /// Gets a session token for the user through the web service (user ID encrypted, reply
        /// decrypted), removes braces from it, and opens the help page with the token and server
        /// ID. Errors are only logged.
        /// </summary>
        private void radMenuItemViewHelp_Click(object sender, EventArgs e)
        {
            TraceService traceService = Utility.GetWebServiceInstance();
            try
            {
                string sessionToken = Encryption.DecryptString(traceService.GetUserSession(Encryption.EncryptString(formUserObj.CurrentUser.UserID)));
                Utility.AddToDiagnosticsLog("Inside radMenuItemViewHelp_Click method encryptedResponse received from web service at:" + traceService.Url);
                System.Diagnostics.Process.Start(Uri.EscapeUriString(string.Format("https://support.example/MyTrace?Token={0}&SID={1}", sessionToken.Replace("{", string.Empty).Replace("}", string.Empty), formUserObj.CurrentServer.ServerID.ToString())));
            }
            catch (Exception ex)
            {
                Utility.AddToDiagnosticsLog("ERROR Inside radMenuItemViewHelp_Click:" + ex.ToString());
            }
        }

        /// <summary>
        /// Disposes the designer components, then the base form.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
    }
}
