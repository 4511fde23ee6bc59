/*
 * Drives one audio recording for a host form: it builds a recorder-backed Recording, an
 * editor-backed disclaimer Recording and an AudioUtility from its three audio components, then
 * records to a WMA file in the user's working folder. Record gets a tracking number from a
 * Transaction unless appending, starts the recorder and the reminder timer, and
 * SetControlButtonState maps each state to button, label and RecordingStateChanged updates.
 * StopRecording raises RecordingCompleted or RecordingStoppedIncomplete depending on how much
 * sound was captured. In auto-record mode, the recorder's audible and silent events switch between
 * Listening and Recording and start new files on silence. LoadRecordingControl, run from Load,
 * must finish before any record, pause or play call, because it creates Recording, AudioUtility
 * and Disclaimer; settings are re-read from the settings file on every access.
 */
namespace MelmeTia.Controls {
    using System;
    using Recordings;
    using Recording = Recordings.Recording;
    using System.Threading;
    using System.IO;
    using System.Windows.Forms;
    using System.Drawing;
    using LandaRen.Core.Utilities;
    using LandaRen.Core.Servers;
    using LandaRen.TraceVoice.Lib;
    using Timer = System.Windows.Forms.Timer;
    using System.Timers;
    

    /// <summary>
    /// Record audio Control for a single recording dialog
    /// </summary>
    public partial class RecordingControl : UserControl {

        public const string SUPPORTED_RECORD_FORMAT = "22050 Hz, Mono, 8 bits";

        public short formatIndexValue;
        public long wmaBitRateValue;
        /// <summary>
        /// When true, Record keeps the existing TrackingNumber, writes to an "_Append.wma" file,
        /// and StopRecording reports that file as is instead of the path returned by Encrypt; the
        /// flag is also passed on in the completion event args.
        /// </summary>
        public bool isAppending;
        /// <summary>
        /// Set just after the recorder starts; StopRecording measures the wall-clock call duration
        /// from it and uses it to enforce a 500 ms minimum before stopping.
        /// </summary>
        private DateTime beginCallTime;
        public DateTime beginCallDateValue;
        /// <summary>
        /// Start of the silence-reminder countdown; ResetReminder sets it, and
        /// reminderTimer_Elapsed compares the current time against it.
        /// </summary>
        public DateTime beginReminderDateValue;
        /// <summary>
        /// Keeps reminderTimer_Elapsed from opening a second reminder box while one is still open,
        /// since the timer keeps firing every 6 seconds.
        /// </summary>
        public bool isShowingReminderValue;
        /// <summary>
        /// Set true by the silent-data event and cleared by ResetReminder; a reminder can only
        /// appear while it is true.
        /// </summary>
        public bool isRecordingSilenceValue;
        /// <summary>
        /// Fires every 6 seconds while recording to check whether the silence reminder is due.
        /// </summary>
        public System.Timers.Timer reminderTimer;
        /// <summary>
        /// 500 ms WinForms timer that blinks the status label; its tick only changes the label
        /// while the state is Paused.
        /// </summary>
        public Timer pauseResumeTimer;
        /// <summary>
        /// Only created by SetPauseButton when PauseTimeoutSeconds is greater than 1; PushPause
        /// starts it in that same case.
        /// </summary>
        public Timer pauseTimeoutTimer;
        /// <summary>
        /// Created anew for each non-appending recording, solely to fetch a new tracking number.
        /// </summary>
        private Transaction transaction;

        /// <summary>
        /// Completed is raised when a stop finds more than 2500 ms of recorded sound, Incomplete
        /// otherwise; both, like TrackingNumberSet and RecordingStateChanged, are raised with
        /// Invoke, so the host must subscribe before recording starts.
        /// </summary>
        public event RecordingControlEventHandler RecordingCompleted;
        public event RecordingControlEventHandler RecordingStoppedIncomplete;
        public event TrackingNumberSetEventHandler TrackingNumberSet;
        public event RecordingStateChangedEventHandler RecordingStateChanged;
        public event EventHandler SaveSelected;

        public delegate void RecordingControlEventHandler(object sender, RecordingInfoEventArgs e);
        public delegate void RecordingStateChangedEventHandler(object sender, RecordingInfoEventArgs e);
        public delegate void SaveEventHandler(object sender, RecordingInfoEventArgs e);
        public delegate void SetRecordingReminderDelegate(bool visible);
        public delegate void TrackingNumberSetEventHandler(object sender, RecordingInfoEventArgs e);

        public short CurrentOutputDeviceID {
            // Reads through AudioUtility, which is only assigned in LoadRecordingControl.
            get { return AudioUtility.CurrentOutputDeviceID; }
        }

        /// <summary>
        /// Created in LoadRecordingControl with the recorder and no editor; its CurrentState drives
        /// the button logic throughout.
        /// </summary>
        public Recording Recording { get; set; }

        /// <summary>
        /// Created with the editor only and loaded from the Disclaimer file; PlayMessage plays it.
        /// </summary>
        private Recording RecordingDisclaimer { get; set; }

        internal AudioUtility AudioUtility { get; set; }

        private Disclaimer Disclaimer { get; set; }

        public User CurrentUser { get; set; }

        public Server CurrentServer { get; set; }

        public string TrackingNumber { get; set; }

        public bool AutoRecordEnabled {
            get {
                // A new SettingsManager reads the file on each access, so changes to the setting
                // take effect immediately; a missing value means off.
                return new SettingsManager(SettingsManager.AppSettingsPath)
                    .GetSetting(UserSettingsEnum.AutoRecordMode.ToString(), "False").ToBool();
            }
        }

        public bool AutoRecordAutoSaveEnabled {
            get {
                // Defaults to on when the setting is missing; only consulted when
                // AutoRecordEnabled is true.
                return new SettingsManager(SettingsManager.AppSettingsPath)
                    .GetSetting(UserSettingsEnum.AutoRecordAutoSave.ToString(), "True").ToBool();
            }
        }

        /// <summary>
        /// Static, so every instance shares it; each LoadRecordingControl call overwrites it from
        /// settings (default 60).
        /// </summary>
        public static int RecordingReminderSeconds { get; set; }

        public static bool ApplicationExitFlag { get; set; }

        public string RecordingDeviceProductName { get; set; }

        public string AudioOutputDeviceProductName { get; set; }

        public RecordingStateEnum CurrentRecordingState {
            get {
                // Before LoadRecordingControl has created Recording, this reports Stopped.
                if (Recording != null) {
                    return Recording.CurrentState;
                }
                return RecordingStateEnum.Stopped;
            }
        }

        public string DefaultInputDevice {
            // Index 0 of the recorder's input device list; the output property below does the same
            // for output devices.
            get { return audioSoundRecorder1.GetInputDeviceDesc(0); }
        }

        public string DefaultOutputDevice {
            get { return audioSoundRecorder1.GetOutputDeviceDesc(0); }
        }

        /// <summary>
        /// The timers are configured here but not started; an exception during setup is only
        /// logged, leaving the control partly initialized.
        /// </summary>
        public RecordingControl() {
            Utility.AddToDiagnosticsLog("Inside RecordingControl Constructor");
            try {
                InitializeComponent();

                BackColor = Utility.TraceGray4;
                pauseResumeTimer = new Timer();
                pauseResumeTimer.Interval = 500;
                pauseResumeTimer.Tick += new EventHandler(pauseResumeTimer_Tick);
                reminderTimer = new System.Timers.Timer();
                // 6000 ms ticks mean the reminder can appear up to about 6 seconds after its
                // threshold is reached.
                reminderTimer.Interval = 1000 * 6;
                reminderTimer.AutoReset = true;
                reminderTimer.Elapsed += new ElapsedEventHandler(reminderTimer_Elapsed);
                durationLabel.Text = "00:00:00";
            }
            catch (Exception ex) {
                Utility.AddToDiagnosticsLog("Inside RecordingControl Constructor Error:" + ex.ToString() + "]");
            }
        }

        /// <summary>
        /// For example, PauseTimeoutSeconds of 30 switches the button to "Credit" and creates a
        /// 30000 ms timeout timer; 0 or 1 leaves a plain Pause button and no timer. This must run
        /// before PushPause whenever the setting is above 1, because PushPause starts that timer.
        /// </summary>
        public void SetPauseButton() {
            pauseButton.Image = Properties.Resources.Pause;
            pauseButton.Text = "Pause";

            var pauseTimeoutSeconds = new SettingsManager(
                SettingsManager.AppSettingsPath
                ).GetSetting(UserSettingsEnum.PauseTimeoutSeconds.ToString(), 0);

            //enable pause credit billing
            if (pauseTimeoutSeconds > 1) {
                pauseButton.Image = Properties.Resources.Pausedollar;
                pauseButton.Text = "Credit";
                pauseTimeoutTimer = new Timer();
                pauseTimeoutTimer.Interval = pauseTimeoutSeconds * 1000;
                pauseTimeoutTimer.Tick += new EventHandler(pauseTimeoutTimer_Tick);
            }

        }
        #region Form Event Handlers
        private void RecordingControl_Load(object sender, System.EventArgs e)
        {
            Utility.AddToDiagnosticsLog("Inside RecordingControl_Load");
            try
            {
                // Any exception from loading is logged and shown to the user rather than
                // propagated to the host.
                LoadRecordingControl();
            }
            catch (Exception ex)
            {
                Utility.AddToDiagnosticsLog("ERROR Inside RecordingControl_Load:" + ex.ToString());
                MessageBox.Show("An error occurred:" + ex.Message);
            }
            Utility.AddToDiagnosticsLog("Finished RecordingControl_Load");
        }

        public void LoadRecordingControl() {
            // The recording system is initialized first; the recorder later raises
            // InputFormatsAvailable, which is what enables the Record button.
            audioSoundRecorder1.InitRecordingSystem();
            Recording = new Recording(audioSoundRecorder1, null);
            RecordingDisclaimer = new Recording(null, audioSoundEditor1);
            AudioUtility = new AudioUtility(audioSoundRecorder1, audioSoundEditor1, audioDjStudio1);
            AudioUtility.RecordingDeviceProductName = RecordingDeviceProductName;
            AudioUtility.SetRecorderToReady();
            // Playback is prepared on the output device AudioUtility selected, and the editor and
            // disclaimer volume below use the same device ID.
            AudioUtility.SetPlaybackToReady(null, new Rectangle(), AudioUtility.CurrentOutputDeviceID);
            Disclaimer = new Disclaimer();
            audioSoundEditor1.OutputDeviceSet(AudioUtility.CurrentOutputDeviceID);
            RecordingDisclaimer.Filename = Disclaimer.FileName;
            RecordingDisclaimer.Load();
            RecordingDisclaimer.SetVolume(audioDjStudio1, AudioUtility.CurrentOutputDeviceID, Disclaimer.DisclaimerVolume);

            pauseButton.Enabled = false;
            pauseButton.ButtonElement.ButtonFillElement.BackColor = Utility.TraceBlueBright3;
            newButton.Enabled = false;
            newButton.ButtonElement.ButtonFillElement.BackColor = Utility.TraceBlueBright3;
            // Record stays disabled here until audioSoundRecorder1_InputFormatsAvailable enables
            // it.
            recordButton.Enabled = false;
            recordButton.ButtonElement.ButtonFillElement.BackColor = Utility.TraceBlueBright3;
            isShowingReminderValue = false;
            isRecordingSilenceValue = false;
            RecordingReminderSeconds = 
              new SettingsManager(SettingsManager.AppSettingsPath).GetSetting(UserSettingsEnum.RecordingReminderSeconds.ToString(), 60);
        }
        

        private void recordButton_Click(object sender, System.EventArgs e) {
            try {
                // Any state other than Stopped, including Listening and Paused, makes this click a
                // stop.
                if (Recording.CurrentState != RecordingStateEnum.Stopped) {
                    if (AutoRecordEnabled) {
                        StopAutoRecord();
                    }
                    else {
                        StopRecording();
                    }
                }
                else if (AutoRecordEnabled) {
                    StartAutoRecord();
                }
                else {
                    Record();
                }
            }
            catch (Exception ex) {
                Utility.AddToDiagnosticsLog("ERROR in recordButton_Click method:" + ex.ToString());
                MessageBox.Show("Error:" + ex.Message);
            }
        }
        public void Record() {
            // Polls every 500 ms on the UI thread with no timeout, so the control is unresponsive
            // until the recorder reports ready.
            while (audioSoundRecorder1.Status != AudioSoundRecorder.enumRecorderStates.rstate_ready)
            {
                Thread.Sleep(500);
            }
            
            // Only a fresh recording gets a new tracking number; an append reuses the current one.
            if (!isAppending)
            {
                try {
                    transaction = new Transaction(CurrentUser, CurrentServer);

                    TrackingNumber = transaction.GetNewTrackingNumber();
                }
                catch(Exception ex)
                {
                    Utility.AddToDiagnosticsLog("ERROR in Record method attempting to get TrackingNumber:" + ex.ToString());
                    MessageBox.Show("Unable to connect to server. Please try again in a few minutes.");
                    // On server failure Pause and New are disabled and nothing is recorded; the
                    // state stays Stopped, which StartAutoRecord checks for.
                    DisableAudioControls();
                    return;
                }
                // The host receives the tracking number before the file name is built or recording
                // starts.
                TrackingNumberSet.Invoke(this, new RecordingInfoEventArgs(TrackingNumber, Name, String.Empty, String.Empty, String.Empty, false, null));
            }

            AudioUtility.SetRecordingFormats(lblWaveForm.Handle);

            // For tracking number "ABC" and ServerID 7 this gives "ABC_7.wma" in the user's
            // working folder, or "ABC_7_Append.wma" when appending.
            string filename = Path.Combine(UserManager.GetUserWorkingFolder(CurrentUser.UserID).FullName, TrackingNumber + "_" + CurrentServer.ServerID.ToString() + ".wma");
            if (isAppending) {
                filename = Path.Combine(UserManager.GetUserWorkingFolder(CurrentUser.UserID).FullName, TrackingNumber + "_" + CurrentServer.ServerID.ToString() + "_Append.wma");
            }
            
            Recording.Filename = filename;

            // The disclaimer is started before the recorder when the disclaimer is configured to
            // play automatically.
            if(Disclaimer.PlayDisclaimerAutomatically)
            {
                PlayMessage();
            }

            Recording.Record(AudioUtility.CurrentInputDeviceID, audioSoundRecorder1.GetInputDeviceChannelDefault(AudioUtility.CurrentInputDeviceID));
            beginCallTime = DateTime.Now;
            SetControlButtonState();
    
            reminderTimer.Start();
            
        }

        private void DisableAudioControls()
        {
            pauseButton.Enabled = false;
            pauseButton.ButtonElement.ButtonFillElement.BackColor = Utility.TraceBlueBright3;
            newButton.Enabled = false;
            newButton.ButtonElement.ButtonFillElement.BackColor = Utility.TraceBlueBright3;
        }

        /// <summary>
        /// Re-reads PauseTimeoutSeconds, updates the buttons and status label for
        /// Recording.CurrentState, and raises RecordingStateChanged with the state name
        /// ("Recording", "Listening", "Paused" or "Ready").
        /// </summary>
        private void SetControlButtonState() {

            var pauseTimeoutSeconds = new SettingsManager(
                SettingsManager.AppSettingsPath
                ).GetSetting(UserSettingsEnum.PauseTimeoutSeconds.ToString(), 0);
            
            switch (Recording.CurrentState) {
                case RecordingStateEnum.Recording:
                    pauseButton.Image = Properties.Resources.Pause;
                    pauseButton.Text = "Pause";
                        
                    if (pauseTimeoutSeconds > 1) {
                        pauseButton.Image = Properties.Resources.Pausedollar;
                        pauseButton.Text = "Credit";
                    }

                    // Pause is enabled in manual mode, in auto mode without auto-save, or whenever
                    // credit mode is on; with auto-record and auto-save on and a timeout of 0 this
                    // branch leaves the button as it was.
                    if (!AutoRecordEnabled || (AutoRecordEnabled && !AutoRecordAutoSaveEnabled) || pauseTimeoutSeconds > 1) {
                        pauseButton.Enabled = true;
                        pauseButton.ButtonElement.ButtonFillElement.BackColor = Utility.TraceBlue;
                    }
     
                    newButton.Enabled = true;
                    newButton.ButtonElement.ButtonFillElement.BackColor = Utility.TraceBlue;
                    recordButton.Text = "Stop";
                    recordButton.Image = Properties.Resources.Stop;
                    statusLabel.Text = "Record";
                    statusLabel.BackColor = Color.Red;
                    statusLabel.ForeColor = Color.Black;
                    RecordingStateChanged.Invoke(this, new RecordingInfoEventArgs(TrackingNumber, Name, String.Empty, String.Empty, String.Empty, false, "Recording"));
                    
                    break;
                    
                case RecordingStateEnum.Listening:
                    pauseButton.Image = Properties.Resources.Pause;
                    pauseButton.Text = "Pause";
                        
                    if( pauseTimeoutSeconds > 1)
                    {
                        pauseButton.Image = Properties.Resources.Pausedollar;
                        pauseButton.Text = "Credit";
                    }

                    if (!AutoRecordEnabled || (AutoRecordEnabled && !AutoRecordAutoSaveEnabled) || pauseTimeoutSeconds > 1) {
                        pauseButton.Enabled = true;
                        pauseButton.ButtonElement.ButtonFillElement.BackColor = Utility.TraceBlue;
                    }
                    // New is only enabled in the Recording state; while Listening it is disabled.
                    newButton.Enabled = false;
                    newButton.ButtonElement.ButtonFillElement.BackColor = Utility.TraceBlueBright3;
                    recordButton.Text = "Stop";
                    recordButton.Image = Properties.Resources.Stop;
                    statusLabel.Text = "Listen";
                    statusLabel.BackColor = Color.Blue;
                    statusLabel.ForeColor = Color.White;
                    RecordingStateChanged.Invoke(this, new RecordingInfoEventArgs(TrackingNumber, Name, String.Empty, String.Empty, String.Empty, false, "Listening"));
                    break;
                    
                // Paused changes only the pause label and the status label, leaving enablement and
                // the Record button as they were, and starts the blink timer.
                case RecordingStateEnum.Paused:
                    pauseButton.Image = Properties.Resources.Pause;
                    pauseButton.Text = "Resume";
                    
                    if( pauseTimeoutSeconds > 1)
                    {
                        pauseButton.Image = Properties.Resources.Pauseddollar;
                        pauseButton.Text = "Credit";
                    }

                    statusLabel.Text = "Paused";
                    statusLabel.BackColor = Color.Red;
                    statusLabel.ForeColor = Color.White;
                    RecordingStateChanged.Invoke(this, new RecordingInfoEventArgs(TrackingNumber, Name, String.Empty, String.Empty, String.Empty, false, "Paused"));
                    pauseResumeTimer.Start();
                    break;
                    
                case RecordingStateEnum.Stopped:
                    pauseButton.Image = Properties.Resources.Pause;
                    pauseButton.Text = "Pause";
                    
                    if( pauseTimeoutSeconds > 1)
                    {
                        pauseButton.Image = Properties.Resources.Pausedollar;
                        pauseButton.Text = "Credit";
                    }

                    pauseButton.Enabled = false;
                    pauseButton.ButtonElement.ButtonFillElement.BackColor = Utility.TraceBlueBright3;
                    newButton.Enabled = false;
                    newButton.ButtonElement.ButtonFillElement.BackColor = Utility.TraceBlueBright3;
                    recordButton.Text = "Rec";
                    recordButton.Image = Properties.Resources.Record1;
                    statusLabel.Text = "Ready";
                    statusLabel.ForeColor = Color.Black;
                    statusLabel.BackColor = Color.Chartreuse;
                    RecordingStateChanged.Invoke(this, new RecordingInfoEventArgs(TrackingNumber, Name, String.Empty, String.Empty, String.Empty, false, "Ready"));
                    break;
            }
        }

        public void StopRecording() {
            // Duration is measured before any padding sleep, so a stop at 200 ms sleeps 300 ms but
            // still reports a 200 ms call duration.
            TimeSpan duration = DateTime.Now.Subtract(beginCallTime);
            // A stop that arrives less than 500 ms after recording began waits until 500 ms have
            // passed before the recorder is stopped.
            if (duration.TotalMilliseconds < 500) {
                Thread.Sleep(500 - (int)duration.TotalMilliseconds);
            }
            reminderTimer.Stop();
            Recording.Stop();
            SetControlButtonState();
            // Less than 2500 ms of recorded sound counts as incomplete, and no file name or
            // durations are reported.
            if (audioSoundRecorder1.RecordedSound.GetDuration() > 2500)
            {
                // A normal recording reports the path returned by Encrypt; an append reports its
                // unencrypted file.
                string filename = isAppending ? Recording.Filename : Recording.Encrypt();
                // 600 seconds is reported whenever the recorder's duration is 43,200,000 ms (12
                // hours) or more.
                TimeSpan totalDuration = TimeSpan.FromSeconds(600);
                //it appears that the audioSoundRecorder1.RecordedSound.GetDuration function can only return an integer.  It does not have the capacity to return the actual number for more than 12 hours as time comes back odd
                if (audioSoundRecorder1.RecordedSound.GetDuration() < 43200000)
                {
                    totalDuration = TimeSpan.FromMilliseconds(audioSoundRecorder1.RecordedSound.GetDuration());
                }
                // For 3,725,000 ms this gives "01:02:05"; only the Hours component is used, so
                // days are never shown.
                string soundDuration = String.Format("{0:D2}:{1:D2}:{2:D2}", totalDuration.Hours, totalDuration.Minutes, totalDuration.Seconds);
                // Call duration is wall-clock time since beginCallTime, not recorded length, so
                // paused time is included.
                string callDuration = String.Format("{0:D2}:{1:D2}:{2:D2}", duration.Hours, duration.Minutes, duration.Seconds);
                
                RecordingCompleted.Invoke(this, 
                    new RecordingInfoEventArgs(TrackingNumber, Name, filename, callDuration, soundDuration, isAppending, null));
                // The duration label is cleared only after a completed recording.
                durationLabel.Text = String.Empty;
            }
            else {
                RecordingStoppedIncomplete.Invoke(this, new RecordingInfoEventArgs(TrackingNumber, Name, String.Empty, String.Empty, String.Empty, isAppending, null));
            }
        }
    

        private void playMessageButton_Click(object sender, System.EventArgs e) {
            PlayMessage();
        }
        private void newButton_Click(object sender, System.EventArgs e) {
            // In auto mode only an active Recording is stopped before a new auto session starts;
            // in manual mode the current take is always stopped and a new one begins, with a new
            // tracking number unless appending.
            if (AutoRecordEnabled) {
                if (Recording.CurrentState == RecordingStateEnum.Recording) {
                    StopAutoRecord();
                }
                StartAutoRecord();
            }
            else {
                StopRecording();
                Record();
            }
        }
        private void pauseButton_Click(object sender, System.EventArgs e) {
            PushPause();
        }
        
        private void audioSoundRecorder1_InputFormatsAvailable(object sender, System.EventArgs e) {
            Utility.AddToDiagnosticsLog("Inside RecordingControl audioSoundRecorder1_InputFormatsAvailable");
            // This event is the point where recording becomes possible; in auto mode it also
            // starts listening straight away, hiding Record when auto-save is on.
            recordButton.Enabled = true;
            recordButton.ButtonElement.ButtonFillElement.BackColor = Utility.TraceBlue;
            if (AutoRecordEnabled) {
                if (AutoRecordAutoSaveEnabled) {
                    recordButton.Visible = false;
                }

                StartAutoRecord();
            }
        }
        private void audioSoundRecorder1_RecordingStarted(object sender, EventArgs e) {
            ResetReminder();
            reminderTimer.Start();
        }     
        private void audioSoundRecorder1_RecordingStopped(object sender, AudioSoundRecorder.RecordingStoppedEventArgs e) {
            reminderTimer.Stop();
            // ResetReminder turns the status label red, so the Ready color is restored right after
            // it.
            ResetReminder();
            statusLabel.BackColor = Color.Chartreuse;
        }
        private void audioSoundRecorder1_RecordingPaused(object sender, EventArgs e) {
            reminderTimer.Stop();
            ResetReminder();
        }
        private void audioSoundRecorder1_RecordingResumed(object sender, EventArgs e) {
            ResetReminder();
            reminderTimer.Start();
        }
        private void audioSoundRecorder1_RecordingFinalizationDone(object sender, AudioSoundRecorder.RecordingFinalizationDoneEventArgs e) {
        }
        private void audioSoundRecorder1_RecordingDuration(object sender, AudioSoundRecorder.RecordingDurationEventArgs e) {
            // The recorder formats its own duration value for the label on each duration event.
            durationLabel.Text = audioSoundRecorder1.GetFormattedTime(e.nDuration, true, false);
            
        }
        private void audioSoundRecorder1_RecordingAudibleData(object sender, EventArgs e) {
            // Audible input restarts the reminder countdown and clears the silence flag.
            ResetReminder();
            if (AutoRecordEnabled) {
                var sm = new SettingsManager(SettingsManager.AppSettingsPath);
                // Raises SilenceMinLength from the 10 set by StartAutoRecord to the configured
                // seconds times 1000; the default of 15 gives 15000.
                audioSoundRecorder1.SilenceMinLength = (short)sm.GetSetting(UserSettingsEnum.AutoRecordSecondsToStart.ToString(), 15) * 1000;
                Recording.CurrentState = RecordingStateEnum.Recording;
                SetControlButtonState();
            }
        }
        private void audioSoundRecorder1_RecordingSilentData(object sender, EventArgs e) {
            ResetReminder();
            isRecordingSilenceValue = true;
            // Pink status marks silence until the next ResetReminder turns it red again.
            statusLabel.BackColor = Color.FromArgb(255, 127, 127);
            reminderTimer.Start();
            // In auto mode, silence during Recording closes the current file and immediately
            // starts a new one under a new tracking number; otherwise the state drops back to
            // Listening.
            if (AutoRecordEnabled) {
                if (CurrentRecordingState == RecordingStateEnum.Recording) {
                    StopAutoRecord();
                    StartAutoRecord();
                }
                else {
                    Recording.CurrentState = RecordingStateEnum.Listening;
                    SetControlButtonState();
                }
                    
            }
        }
        #endregion Form Event Handlers

        #region Methods
        private DialogResult ShowMessage(string msg, string title) {
            isShowingReminderValue = true;
            DialogResult temp = MessageBox.Show(this, msg, title, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            ResetReminder();
            return temp;
        }
        
        private delegate DialogResult MessageBoxDelegate(string msg, string title); // message box

        private void reminderTimer_Elapsed(object sender, ElapsedEventArgs e) {
            // Reminders only apply in manual mode and only after a silent-data event; with the
            // default 60 seconds a reminder is due once 61 seconds have passed since the last
            // reset.
            if (!AutoRecordEnabled && isRecordingSilenceValue) {
                
                var timeSinceReminderReset = DateTime.Now.Subtract(beginReminderDateValue);
                if (timeSinceReminderReset.TotalSeconds >= RecordingReminderSeconds + 1) {
                    if (!isShowingReminderValue) {
                        isShowingReminderValue = true;
                        MessageBox.Show(Utility.RECORDING_REMINDER_TEXT, Utility.APPLICATION_NAME);
                        // After the box is dismissed the countdown restarts and the silence flag
                        // is cleared, so another reminder needs a new silent-data event.
                        ResetReminder();
                        isShowingReminderValue = false;
                    }
                }
            }
        }
        
        /// <summary>
        /// Restarts the silence reminder countdown
        /// </summary>
        private void ResetReminder() {
            isRecordingSilenceValue = false;
            beginReminderDateValue = DateTime.Now;
            statusLabel.BackColor = Color.Red;
        }
        /// <summary>
        /// Renews audio controls
        /// </summary>
        internal void ResetAudio() {
            // The recorder is reset using the input device ID of the AudioUtility being replaced,
            // then a fresh AudioUtility is built over the same components.
            audioSoundRecorder1.ResetControl(AudioUtility.CurrentInputDeviceID, audioSoundRecorder1.GetInputDeviceChannelDefault(AudioUtility.CurrentInputDeviceID));
            audioSoundEditor1.ResetControl();
            AudioUtility = new AudioUtility(audioSoundRecorder1, audioSoundEditor1, audioDjStudio1);
            AudioUtility.RecordingDeviceProductName = RecordingDeviceProductName;
            AudioUtility.SetRecorderToReady();
        }
        /// <summary>
        /// Plays the disclaimer message
        /// </summary>
        internal void PlayMessage() {
            RecordingDisclaimer.Play();
        }
        /// <summary>
        /// Push Pause button in external event
        /// </summary>
        internal void PushPause() {
            // Recording.Pause is also called while Paused by pauseTimeoutTimer_Tick, and the
            // buttons are then refreshed from whatever state it leaves.
            Recording.Pause();
            var pauseTimeoutSeconds = new SettingsManager(
                SettingsManager.AppSettingsPath
                ).GetSetting(UserSettingsEnum.PauseTimeoutSeconds.ToString(), 0);
            if (pauseTimeoutSeconds > 1) {
                // Relies on pauseTimeoutTimer having been created by SetPauseButton under the same
                // setting check.
                pauseTimeoutTimer.Start();
            }
            SetControlButtonState();
        }

        /// <summary>
        /// Acts once: if still Paused when the timeout elapses, Pause is called again and the
        /// buttons refreshed; the timer then stops itself either way.
        /// </summary>
        private void pauseTimeoutTimer_Tick(object sender, EventArgs e) {
            if (Recording.CurrentState == RecordingStateEnum.Paused) {
                Recording.Pause();
                SetControlButtonState();
            }
            pauseTimeoutTimer.Stop();
        }
        private void pauseResumeTimer_Tick(object sender, EventArgs e) {
            if (Recording.CurrentState == RecordingStateEnum.Paused) {
                // Swaps red-on-white and white-on-red on each 500 ms tick, so the label blinks
                // once per second.
                if (statusLabel.BackColor == Color.Red) {
                    statusLabel.BackColor = Color.White;
                    statusLabel.ForeColor = Color.Red;
                }
                else {
                    statusLabel.BackColor = Color.Red;
                    statusLabel.ForeColor = Color.White;
                }
            }
        }

        public void StartAutoRecord() {
            Utility.AddToDiagnosticsLog("Entered StartAutoRecord method");
            Record();
            // Record leaves the state Stopped when the server call fails, so listening is not
            // entered.
            if (Recording.CurrentState == RecordingStateEnum.Stopped) {
                return;
            }
            // A short silence length while listening; audioSoundRecorder1_RecordingAudibleData
            // raises it once audio is heard.
            audioSoundRecorder1.SilenceMinLength = 10;
            Recording.CurrentState = RecordingStateEnum.Listening;
            SetControlButtonState();
            Utility.AddToDiagnosticsLog("Finished StartAutoRecord method");
        }
        
        /// <summary>
        /// Stop Auto Record. Must be done to write out the file. Otherwise could lead to corrupt file.
        /// </summary>
        public void StopAutoRecord() {
            Utility.AddToDiagnosticsLog("Entered StopAutoRecord method");
            // Stopping through StopRecording also raises the completed or incomplete event for the
            // host.
            StopRecording();
            Utility.AddToDiagnosticsLog("Finished StopAutoRecord method");
        }

        #endregion

        internal void StopRecordingAutoRecordNotAutoSave() {
            // Same stop path as StopRecording, including the 2500 ms completion check.
            StopRecording();
        }
    }
}
