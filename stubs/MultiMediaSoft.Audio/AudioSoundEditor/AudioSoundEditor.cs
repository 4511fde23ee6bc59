// Stand-in for the MultiMedia Soft AudioSoundEditor control (no registry serves it). It loads PCM WAV
// files (whatever their extension), appends one to another of the same rate and channels in append
// loading mode, and exports the sound, or a part of it, to a WAV file at its own rate and channels.
// Loading and exporting finish before the call returns; SoundLoadingDone and SoundExportDone follow
// afterwards, as with a device. There is no sound card: PlaySound only times the sound.
using System;
using System.IO;
using System.Threading;
using System.Windows.Forms;
using MultiMediaSoft.Audio;

namespace AudioSoundEditor
{
    [System.ComponentModel.DesignerCategory("Code")]
    public class AudioSoundEditor : UserControl
    {
        public delegate void SoundLoadingDoneEventHandler(object sender, SoundLoadingDoneEventArgs e);
        public delegate void SoundExportDoneEventHandler(object sender, SoundExportDoneEventArgs e);

        public event SoundLoadingDoneEventHandler SoundLoadingDone;
        public event SoundExportDoneEventHandler SoundExportDone;

        private readonly SynchronizationContext uiContext = SynchronizationContext.Current;
        private bool busy;
        private bool undoEnabled;
        private enumLoadingModes loadingMode;
        private short outputDevice;
        private WaveData sound;
        private System.Threading.Timer playbackTimer;
        private int playbackId;

        public AudioSoundEditor()
        {
            EncodeFormats = new EncodeFormatsSettings();
        }

        public EncodeFormatsSettings EncodeFormats { get; private set; }

        public enumErrorCodes LastError { get; private set; }

        /// <summary>Prepares the editor: no sound, loading mode new.</summary>
        public enumErrorCodes InitEditor()
        {
            ResetControl();
            return Result(enumErrorCodes.ERR_NOERROR);
        }

        public void UndoEnable(bool bEnable)
        {
            undoEnabled = bEnable;
        }

        /// <summary>Output device of playback: 0 is the one device here, -1 the default one.</summary>
        public enumErrorCodes OutputDeviceSet(short nOutputDevice)
        {
            if (nOutputDevice < -1 || nOutputDevice > 0)
            {
                return Result(enumErrorCodes.ERR_INVALID_DEVICE);
            }
            outputDevice = nOutputDevice;
            return Result(enumErrorCodes.ERR_NOERROR);
        }

        /// <summary>Empties the editor: no sound, playback stopped, loading mode back to new.</summary>
        public void ResetControl()
        {
            StopSound();
            sound = null;
            busy = false;
            loadingMode = enumLoadingModes.LOAD_MODE_NEW;
        }

        public enumErrorCodes SetLoadingMode(enumLoadingModes nMode)
        {
            loadingMode = nMode;
            return Result(enumErrorCodes.ERR_NOERROR);
        }

        /// <summary>Loads the file; in append mode it goes at the end of the sound already loaded. SoundLoadingDone follows.</summary>
        public enumErrorCodes LoadSound(string strPathname)
        {
            if (busy)
            {
                return Result(enumErrorCodes.ERR_EDITOR_BUSY);
            }
            if (string.IsNullOrEmpty(strPathname) || !File.Exists(strPathname))
            {
                return Result(enumErrorCodes.ERR_FILE_NOT_FOUND);
            }
            WaveData loaded;
            try
            {
                loaded = WaveData.Read(strPathname);
            }
            catch (InvalidDataException)
            {
                return Result(enumErrorCodes.ERR_INVALID_FORMAT);
            }
            bool append = loadingMode == enumLoadingModes.LOAD_MODE_APPEND && sound != null;
            if (append && (loaded.Frequency != sound.Frequency || loaded.Channels != sound.Channels))
            {
                return Result(enumErrorCodes.ERR_INVALID_FORMAT);
            }
            StopSound();
            sound = append ? sound.Append(loaded) : loaded;
            busy = true;
            EventPost.Post(this, uiContext, () =>
            {
                busy = false;
                SoundLoadingDone?.Invoke(this, new SoundLoadingDoneEventArgs());
            });
            return Result(enumErrorCodes.ERR_NOERROR);
        }

        /// <summary>Sample rate of the loaded sound in Hz (0 when none).</summary>
        public int GetFrequency()
        {
            return sound == null ? 0 : sound.Frequency;
        }

        /// <summary>Channels of the loaded sound (0 when none).</summary>
        public short GetChannels()
        {
            return sound == null ? (short)0 : sound.Channels;
        }

        /// <summary>
        /// Writes the sound from nStartPosition to nEndPosition (milliseconds; -1 is the end) to the file at
        /// its own rate and channels (no other is taken); nBitsPerSample 0 keeps the loaded sample size.
        /// SoundExportDone follows.
        /// </summary>
        public enumErrorCodes ExportToFile(int nFrequency, short nChannels, short nBitsPerSample, int nStartPosition, int nEndPosition, string strOutputPathname)
        {
            if (busy)
            {
                return Result(enumErrorCodes.ERR_EDITOR_BUSY);
            }
            if (sound == null)
            {
                return Result(enumErrorCodes.ERR_NOTHING_LOADED);
            }
            if (nFrequency != sound.Frequency || nChannels != sound.Channels || (nBitsPerSample != 0 && nBitsPerSample != 8 && nBitsPerSample != 16))
            {
                return Result(enumErrorCodes.ERR_INVALID_FORMAT);
            }
            try
            {
                sound.Range(nStartPosition, nEndPosition).ConvertTo(nBitsPerSample == 0 ? sound.BitsPerSample : nBitsPerSample).Write(strOutputPathname);
            }
            catch (Exception ex) when (ex is IOException || ex is UnauthorizedAccessException || ex is ArgumentException || ex is NotSupportedException)
            {
                return Result(enumErrorCodes.ERR_INVALID_PATH);
            }
            busy = true;
            EventPost.Post(this, uiContext, () =>
            {
                busy = false;
                SoundExportDone?.Invoke(this, new SoundExportDoneEventArgs());
            });
            return Result(enumErrorCodes.ERR_NOERROR);
        }

        /// <summary>Plays the loaded sound (timed only): the playback status is playing until its end.</summary>
        public enumErrorCodes PlaySound()
        {
            if (sound == null)
            {
                return Result(enumErrorCodes.ERR_NOTHING_LOADED);
            }
            StopSound();
            int id = ++playbackId;
            playbackTimer = new System.Threading.Timer(state => EventPost.Post(this, uiContext, () =>
            {
                if (id == playbackId && playbackTimer != null)
                {
                    StopSound();
                }
            }), null, sound.DurationMs, Timeout.Infinite);
            return Result(enumErrorCodes.ERR_NOERROR);
        }

        public enumErrorCodes StopSound()
        {
            if (playbackTimer != null)
            {
                playbackTimer.Dispose();
                playbackTimer = null;
            }
            return Result(enumErrorCodes.ERR_NOERROR);
        }

        public enumPlaybackStatus GetPlaybackStatus()
        {
            return playbackTimer != null ? enumPlaybackStatus.PLAYBACK_PLAYING : enumPlaybackStatus.PLAYBACK_STOPPED;
        }

        private enumErrorCodes Result(enumErrorCodes code)
        {
            LastError = code;
            return code;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                StopSound();
            }
            base.Dispose(disposing);
        }
    }
}
