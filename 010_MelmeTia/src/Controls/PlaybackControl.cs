using System;
using System.Drawing;
using System.Windows.Forms;

namespace MelmeTia.Controls
{
    /// <summary>
    /// Plays back a selected recording (top panel), and from there starts a new recording, appends a take to
    /// this one, or quick-saves its index data.
    /// </summary>
    public class PlaybackControl : UserControl
    {
        private const short PLAYER = 0;

        public delegate void SoundLoadedEvent(object sender, SoundLoadedEventArgs e);
        public delegate void InitiateAppendEventHandler(object sender, RecordingInfoEventArgs e);

        public event EventHandler InitiateRecording;
        public event SoundLoadedEvent SoundLoaded;
        public event InitiateAppendEventHandler InitiateAppend;
        public event EventHandler QuickSave;

        private AudioDjStudio.AudioDjStudio audioDjStudio1;
        private Button playButton;
        private Button stopButton;
        private Button appendButton;
        private Button newButton;
        private Button saveButton;
        private Label positionLabel;
        private Timer positionTimer;
        private bool soundSystemReady;
        private int startPosition;

        public PlaybackControl()
        {
            InitializeComponent();
            BackColor = Utility.TraceGray4;
        }

        public string TrackingNumber { get; set; }

        private string FileName { get; set; }

        /// <summary>
        /// Loads the recording into the player, positioned at startPosition milliseconds; SoundLoaded follows.
        /// </summary>
        public void LoadFile(string fileName, int startPosition)
        {
            if (!soundSystemReady)
            {
                audioDjStudio1.InitSoundSystem(1, 0);
                soundSystemReady = true;
            }
            FileName = fileName;
            this.startPosition = startPosition;
            AudioDjStudio.enumErrorCodes result = audioDjStudio1.LoadSound(PLAYER, fileName);
            if (result != AudioDjStudio.enumErrorCodes.ERR_NOERROR)
            {
                Utility.AddToDiagnosticsLog("ERROR Inside PlaybackControl.LoadFile " + fileName + ":" + result);
                positionLabel.Text = "Unable to load recording";
            }
        }

        /// <summary>
        /// Stops playing and unloads the sound, so its file is free.
        /// </summary>
        public void ClearAudioSession()
        {
            positionTimer.Stop();
            if (soundSystemReady)
            {
                audioDjStudio1.CloseSound(PLAYER);
            }
            playButton.Text = "Play";
            positionLabel.Text = "00:00:00 / 00:00:00";
        }

        private static string FormatDuration(int milliseconds)
        {
            return TimeSpan.FromMilliseconds(milliseconds).ToString("hh\\:mm\\:ss");
        }

        private void ShowPosition()
        {
            positionLabel.Text = FormatDuration(audioDjStudio1.GetCurrentPos(PLAYER)) + " / " + FormatDuration(audioDjStudio1.GetSoundDuration(PLAYER));
        }

        private void audioDjStudio1_SoundLoaded(object sender, AudioDjStudio.PlayerEventArgs e)
        {
            if (startPosition > 0)
            {
                audioDjStudio1.SeekSound(PLAYER, startPosition);
            }
            ShowPosition();
            SoundLoaded?.Invoke(this, new SoundLoadedEventArgs(FormatDuration(audioDjStudio1.GetSoundDuration(PLAYER))));
        }

        private void audioDjStudio1_SoundDone(object sender, AudioDjStudio.PlayerEventArgs e)
        {
            positionTimer.Stop();
            playButton.Text = "Play";
            ShowPosition();
        }

        private void playButton_Click(object sender, EventArgs e)
        {
            switch (audioDjStudio1.GetPlayerStatus(PLAYER))
            {
                case AudioDjStudio.enumPlayerStatus.SOUND_PLAYING:
                    audioDjStudio1.PauseSound(PLAYER);
                    positionTimer.Stop();
                    playButton.Text = "Play";
                    break;
                case AudioDjStudio.enumPlayerStatus.SOUND_PAUSED:
                    audioDjStudio1.ResumeSound(PLAYER);
                    positionTimer.Start();
                    playButton.Text = "Pause";
                    break;
                case AudioDjStudio.enumPlayerStatus.SOUND_STOPPED:
                    audioDjStudio1.PlaySound(PLAYER);
                    positionTimer.Start();
                    playButton.Text = "Pause";
                    break;
            }
            ShowPosition();
        }

        private void stopButton_Click(object sender, EventArgs e)
        {
            audioDjStudio1.StopSound(PLAYER);
            positionTimer.Stop();
            playButton.Text = "Play";
            ShowPosition();
        }

        private void appendButton_Click(object sender, EventArgs e)
        {
            string fileName = FileName;
            ClearAudioSession();
            InitiateAppend?.Invoke(this, new RecordingInfoEventArgs(TrackingNumber, Name, fileName, string.Empty, string.Empty, true, null));
        }

        private void newButton_Click(object sender, EventArgs e)
        {
            ClearAudioSession();
            InitiateRecording?.Invoke(this, EventArgs.Empty);
        }

        private void saveButton_Click(object sender, EventArgs e)
        {
            QuickSave?.Invoke(this, EventArgs.Empty);
        }

        private void positionTimer_Tick(object sender, EventArgs e)
        {
            ShowPosition();
        }

        private static Button BuildButton(string name, string text, int left)
        {
            return new Button
            {
                BackColor = Utility.TraceBlue,
                FlatStyle = FlatStyle.Flat,
                Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold),
                ForeColor = Color.White,
                Location = new Point(left, 4),
                Margin = new Padding(1),
                Name = name,
                Size = new Size(50, 40),
                Text = text
            };
        }

        private void InitializeComponent()
        {
            audioDjStudio1 = new AudioDjStudio.AudioDjStudio();
            playButton = BuildButton("playButton", "Play", 4);
            stopButton = BuildButton("stopButton", "Stop", 56);
            appendButton = BuildButton("appendButton", "Append", 108);
            newButton = BuildButton("newButton", "New", 160);
            saveButton = BuildButton("saveButton", "Save", 212);
            positionLabel = new Label();
            positionTimer = new Timer();
            SuspendLayout();
            // 
            // audioDjStudio1
            // 
            audioDjStudio1.Location = new Point(280, 60);
            audioDjStudio1.Name = "audioDjStudio1";
            audioDjStudio1.Size = new Size(1, 1);
            audioDjStudio1.Visible = false;
            audioDjStudio1.SoundLoaded += new AudioDjStudio.AudioDjStudio.PlayerEventHandler(audioDjStudio1_SoundLoaded);
            audioDjStudio1.SoundDone += new AudioDjStudio.AudioDjStudio.PlayerEventHandler(audioDjStudio1_SoundDone);
            playButton.Click += new EventHandler(playButton_Click);
            stopButton.Click += new EventHandler(stopButton_Click);
            appendButton.Click += new EventHandler(appendButton_Click);
            newButton.Click += new EventHandler(newButton_Click);
            saveButton.Click += new EventHandler(saveButton_Click);
            // 
            // positionLabel
            // 
            positionLabel.Location = new Point(4, 52);
            positionLabel.Name = "positionLabel";
            positionLabel.Size = new Size(260, 18);
            positionLabel.Text = "00:00:00 / 00:00:00";
            // 
            // positionTimer
            // 
            positionTimer.Interval = 500;
            positionTimer.Tick += new EventHandler(positionTimer_Tick);
            // 
            // PlaybackControl
            // 
            Controls.Add(playButton);
            Controls.Add(stopButton);
            Controls.Add(appendButton);
            Controls.Add(newButton);
            Controls.Add(saveButton);
            Controls.Add(positionLabel);
            Controls.Add(audioDjStudio1);
            Margin = new Padding(1);
            Name = "playbackControl";
            Size = new Size(268, 76);
            ResumeLayout(false);
        }
    }
}
