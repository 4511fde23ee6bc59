// Stand-in for the MultiMedia Soft AudioSoundRecorder control (no registry serves it). There is no
// sound card here: the input devices are a microphone and the USB sound devices that the USBLib stand-in
// reports as connected (by product name); each "hears" a steady 440 Hz tone, and Stop writes a PCM WAV file
// (whatever the file's extension) as long as the time spent recording, pauses left out; a recording whose
// device is unplugged stops as Stop stops it. The events
// come in the order a device gives them: InputFormatsAvailable, RecordingStarted, RecordingAudibleData
// / RecordingSilentData and RecordingDuration while recording, RecordingPaused / RecordingResumed,
// RecordingStopped, RecordingFinalizationDone.
using System;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using MultiMediaSoft.Audio;

namespace AudioSoundRecorder
{
    [System.ComponentModel.DesignerCategory("Code")]
    public class AudioSoundRecorder : UserControl
    {
        public delegate void EventHandler(object sender, EventArgs e);
        public delegate void RecordingStoppedEventHandler(object sender, RecordingStoppedEventArgs e);
        public delegate void RecordingDurationEventHandler(object sender, RecordingDurationEventArgs e);
        public delegate void RecordingFinalizationDoneEventHandler(object sender, RecordingFinalizationDoneEventArgs e);

        public event EventHandler InputFormatsAvailable;
        public event EventHandler RecordingStarted;
        public event EventHandler RecordingAudibleData;
        public event EventHandler RecordingSilentData;
        public event EventHandler RecordingPaused;
        public event EventHandler RecordingResumed;
        public event RecordingStoppedEventHandler RecordingStopped;
        public event RecordingDurationEventHandler RecordingDuration;
        public event RecordingFinalizationDoneEventHandler RecordingFinalizationDone;

        private static string[] InputDevices
        {
            get { return new[] { "Microphone (stand-in)" }.Concat(USBLib.USB.GetConnectedDevices().Select(device => device.Product)).ToArray(); }
        }

        private static readonly string[] OutputDevices = { "Speakers (stand-in)" };
        private static readonly string[] InputFormats = { "8000 Hz, Mono, 8 bits", "11025 Hz, Mono, 8 bits", "22050 Hz, Mono, 8 bits", "22050 Hz, Mono, 16 bits", "44100 Hz, Stereo, 16 bits" };
        private const double ToneFrequency = 440.0;
        private const double ToneLevel = 0.25;

        private readonly SynchronizationContext uiContext = SynchronizationContext.Current;
        private readonly System.Windows.Forms.Timer levelTimer = new System.Windows.Forms.Timer { Interval = 200 };
        private readonly Stopwatch recordingClock = new Stopwatch();
        private bool initialized;
        private short inputFormatIndex;
        private string outputPath;
        private string recordingDevice;
        private bool hearingAudio;
        private long silentSinceMs;

        public AudioSoundRecorder()
        {
            Status = enumRecorderStates.rstate_notready;
            RecordedSound = new RecordedSoundObject();
            levelTimer.Tick += levelTimer_Tick;
        }

        public enumRecorderStates Status { get; private set; }

        public RecordedSoundObject RecordedSound { get; private set; }

        /// <summary>Level, in percent of full scale, below which the input counts as silent.</summary>
        public short SilenceThreshold { get; set; }

        /// <summary>Milliseconds of silence before RecordingSilentData is raised.</summary>
        public int SilenceMinLength { get; set; }

        // The encoder settings are kept; the stand-in always writes PCM WAV.
        public string EncodeAacCustomString { get; set; }
        public enumAacEncodeModes EncodeAacMode { get; set; }
        public float EncodeAacQuality { get; set; }
        public bool EncodeAacWrapInMP4 { get; set; }
        public enumEncodingFormats EncodeFormatForCdRipping { get; set; }
        public enumEncodingFormats EncodeFormatForExporting { get; set; }
        public enumEncodingFormats EncodeFormatForRecording { get; set; }
        public int EncodeMp3ABR { get; set; }
        public int EncodeMp3CBR { get; set; }
        public string EncodeMp3CustomString { get; set; }
        public bool EncodeMp3Downmix { get; set; }
        public enumMp3EncodeModes EncodeMp3Mode { get; set; }
        public enumMp3EncodePresets EncodeMp3Presets { get; set; }
        public int EncodeOggBitrate { get; set; }
        public string EncodeOggCustomString { get; set; }
        public bool EncodeOggDownmix { get; set; }
        public enumOggEncodeModes EncodeOggMode { get; set; }
        public float EncodeOggQuality { get; set; }
        public int EncodeOggResampleFreq { get; set; }
        public int EncodeWmaCBR { get; set; }
        public enumWmaEncodeModes EncodeWmaMode { get; set; }
        public int EncodeWmaVBRQuality { get; set; }

        /// <summary>Makes the recorder ready; InputFormatsAvailable follows.</summary>
        public enumErrorCodes InitRecordingSystem()
        {
            initialized = true;
            Status = enumRecorderStates.rstate_ready;
            Raise(() => InputFormatsAvailable?.Invoke(this, EventArgs.Empty));
            return enumErrorCodes.ERR_NOERROR;
        }

        /// <summary>Ends any recording (its file is written), selects the device again; InputFormatsAvailable follows.</summary>
        public enumErrorCodes ResetControl(short nInputDevice, short nInputChannel)
        {
            if (!IsValidInput(nInputDevice, nInputChannel))
            {
                return enumErrorCodes.ERR_INVALID_DEVICE;
            }
            if (Status == enumRecorderStates.rstate_recording || Status == enumRecorderStates.rstate_paused)
            {
                Stop();
            }
            return InitRecordingSystem();
        }

        public short GetInputDevicesCount()
        {
            return (short)InputDevices.Length;
        }

        public string GetInputDeviceDesc(int nInputDevice)
        {
            return nInputDevice >= 0 && nInputDevice < InputDevices.Length ? InputDevices[nInputDevice] : string.Empty;
        }

        public short GetOutputDevicesCount()
        {
            return (short)OutputDevices.Length;
        }

        public string GetOutputDeviceDesc(int nOutputDevice)
        {
            return nOutputDevice >= 0 && nOutputDevice < OutputDevices.Length ? OutputDevices[nOutputDevice] : string.Empty;
        }

        public short GetInputDeviceChannelsCount(short nInputDevice)
        {
            return (short)(nInputDevice >= 0 && nInputDevice < InputDevices.Length ? 1 : 0);
        }

        public short GetInputDeviceChannelDefault(short nInputDevice)
        {
            return 0;
        }

        public short GetInputFormatsCount()
        {
            return (short)InputFormats.Length;
        }

        /// <summary>For example "22050 Hz, Mono, 8 bits".</summary>
        public string GetInputFormatDesc(short nFormat)
        {
            return nFormat >= 0 && nFormat < InputFormats.Length ? InputFormats[nFormat] : string.Empty;
        }

        /// <summary>Format of the next recordings, an index into the input formats.</summary>
        public enumErrorCodes SetInputFormat(short nFormat)
        {
            if (nFormat < 0 || nFormat >= InputFormats.Length)
            {
                return enumErrorCodes.ERR_INVALID_FORMAT;
            }
            inputFormatIndex = nFormat;
            return enumErrorCodes.ERR_NOERROR;
        }

        /// <summary>Starts recording from the input device into the given file (written when the recording stops).</summary>
        public enumErrorCodes StartRecording(short nInputDevice, short nInputChannel, string strOutputPathname)
        {
            if (!initialized)
            {
                return enumErrorCodes.ERR_NOT_INITIALIZED;
            }
            if (Status != enumRecorderStates.rstate_ready)
            {
                return enumErrorCodes.ERR_RECORDER_BUSY;
            }
            if (!IsValidInput(nInputDevice, nInputChannel))
            {
                return enumErrorCodes.ERR_INVALID_DEVICE;
            }
            if (string.IsNullOrEmpty(strOutputPathname))
            {
                return enumErrorCodes.ERR_INVALID_PATH;
            }
            outputPath = strOutputPathname;
            recordingDevice = InputDevices[nInputDevice];
            hearingAudio = false;
            silentSinceMs = 0;
            RecordedSound.DurationMs = 0;
            recordingClock.Reset();
            recordingClock.Start();
            Status = enumRecorderStates.rstate_recording;
            levelTimer.Start();
            Raise(() => RecordingStarted?.Invoke(this, EventArgs.Empty));
            return enumErrorCodes.ERR_NOERROR;
        }

        public enumErrorCodes Pause()
        {
            if (Status != enumRecorderStates.rstate_recording)
            {
                return enumErrorCodes.ERR_NOT_RECORDING;
            }
            recordingClock.Stop();
            levelTimer.Stop();
            Status = enumRecorderStates.rstate_paused;
            Raise(() => RecordingPaused?.Invoke(this, EventArgs.Empty));
            return enumErrorCodes.ERR_NOERROR;
        }

        public enumErrorCodes Resume()
        {
            if (Status != enumRecorderStates.rstate_paused)
            {
                return enumErrorCodes.ERR_NOT_RECORDING;
            }
            recordingClock.Start();
            levelTimer.Start();
            Status = enumRecorderStates.rstate_recording;
            Raise(() => RecordingResumed?.Invoke(this, EventArgs.Empty));
            return enumErrorCodes.ERR_NOERROR;
        }

        /// <summary>Ends the recording: the WAV file is complete and RecordedSound tells its length when this returns.</summary>
        public enumErrorCodes Stop()
        {
            if (Status != enumRecorderStates.rstate_recording && Status != enumRecorderStates.rstate_paused)
            {
                return enumErrorCodes.ERR_NOT_RECORDING;
            }
            recordingClock.Stop();
            levelTimer.Stop();
            int durationMs = (int)Math.Min(recordingClock.ElapsedMilliseconds, int.MaxValue);
            Status = enumRecorderStates.rstate_ready;
            RecordedSound.DurationMs = durationMs;
            try
            {
                WriteTone(outputPath, durationMs);
            }
            catch (IOException)
            {
                return enumErrorCodes.ERR_INVALID_PATH;
            }
            catch (UnauthorizedAccessException)
            {
                return enumErrorCodes.ERR_INVALID_PATH;
            }
            Raise(() => RecordingStopped?.Invoke(this, new RecordingStoppedEventArgs()));
            Raise(() => RecordingFinalizationDone?.Invoke(this, new RecordingFinalizationDoneEventArgs()));
            return enumErrorCodes.ERR_NOERROR;
        }

        /// <summary>Milliseconds as "hh:mm:ss" (or "mm:ss"), with ".mmm" when asked.</summary>
        public string GetFormattedTime(int nTime, bool bShowHours, bool bShowMilliseconds)
        {
            TimeSpan time = TimeSpan.FromMilliseconds(Math.Max(nTime, 0));
            string text = bShowHours
                ? string.Format(CultureInfo.InvariantCulture, "{0:D2}:{1:D2}:{2:D2}", (int)time.TotalHours, time.Minutes, time.Seconds)
                : string.Format(CultureInfo.InvariantCulture, "{0:D2}:{1:D2}", (int)time.TotalMinutes, time.Seconds);
            return bShowMilliseconds ? text + "." + time.Milliseconds.ToString("D3", CultureInfo.InvariantCulture) : text;
        }

        private bool IsValidInput(short nInputDevice, short nInputChannel)
        {
            return nInputDevice >= 0 && nInputDevice < InputDevices.Length && nInputChannel >= 0 && nInputChannel < GetInputDeviceChannelsCount(nInputDevice);
        }

        private void levelTimer_Tick(object sender, EventArgs e)
        {
            if (!InputDevices.Contains(recordingDevice))
            {
                // The device was unplugged: the recording ends there, as Stop ends it.
                Stop();
                return;
            }
            long nowMs = recordingClock.ElapsedMilliseconds;
            bool audible = ToneLevel * 100 > SilenceThreshold;
            if (audible && !hearingAudio)
            {
                hearingAudio = true;
                RecordingAudibleData?.Invoke(this, EventArgs.Empty);
            }
            else if (!audible)
            {
                if (hearingAudio || silentSinceMs == 0)
                {
                    hearingAudio = false;
                    silentSinceMs = Math.Max(nowMs, 1);
                }
                else if (nowMs - silentSinceMs >= SilenceMinLength)
                {
                    silentSinceMs = Math.Max(nowMs, 1);
                    RecordingSilentData?.Invoke(this, EventArgs.Empty);
                }
            }
            RecordingDuration?.Invoke(this, new RecordingDurationEventArgs((int)nowMs));
        }

        private void WriteTone(string path, int durationMs)
        {
            string[] parts = InputFormats[inputFormatIndex].Split(' ');
            var wave = new WaveData
            {
                Frequency = int.Parse(parts[0], CultureInfo.InvariantCulture),
                Channels = (short)(parts[2] == "Stereo," ? 2 : 1),
                BitsPerSample = short.Parse(parts[3], CultureInfo.InvariantCulture)
            };
            long frames = (long)durationMs * wave.Frequency / 1000;
            wave.Pcm = new byte[wave.Frequency * wave.BlockAlign];
            using (var writer = new BinaryWriter(File.Create(path)))
            {
                WaveData.WriteHeader(writer, wave.Frequency, wave.Channels, wave.BitsPerSample, (int)(frames * wave.BlockAlign));
                for (long first = 0; first < frames; first += wave.Frequency)
                {
                    long count = Math.Min(wave.Frequency, frames - first);
                    for (long i = 0; i < count; i++)
                    {
                        double value = ToneLevel * Math.Sin(2 * Math.PI * ToneFrequency * (first + i) / wave.Frequency);
                        for (int c = 0; c < wave.Channels; c++)
                        {
                            wave.SetSample(i, c, value);
                        }
                    }
                    writer.Write(wave.Pcm, 0, (int)(count * wave.BlockAlign));
                }
            }
        }

        private void Raise(Action raise)
        {
            EventPost.Post(this, uiContext, raise);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                levelTimer.Dispose();
            }
            base.Dispose(disposing);
        }
    }
}
