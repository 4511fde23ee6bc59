using System;
using System.Drawing;
using System.Windows.Forms;
using LandaRen.TraceVoice.Lib;
using MelmeTia.Controls;

namespace MelmeTia.Recordings
{
    /// <summary>
    /// Picks the input and output devices named in the settings and readies the recorder and the players.
    /// </summary>
    internal class AudioUtility
    {
        private readonly AudioSoundRecorder.AudioSoundRecorder recorder;
        private readonly AudioSoundEditor.AudioSoundEditor editor;
        private readonly AudioDjStudio.AudioDjStudio player;

        public AudioUtility(AudioSoundRecorder.AudioSoundRecorder recorder, AudioSoundEditor.AudioSoundEditor editor, AudioDjStudio.AudioDjStudio player)
        {
            this.recorder = recorder;
            this.editor = editor;
            this.player = player;
            CurrentOutputDeviceID = FindOutputDevice();
        }

        /// <summary>
        /// Product name (or part of it) of the recording device to use; see SetRecorderToReady.
        /// </summary>
        public string RecordingDeviceProductName { get; set; }

        public short CurrentInputDeviceID { get; private set; }

        public short CurrentOutputDeviceID { get; private set; }

        /// <summary>
        /// True when no input device matched RecordingDeviceProductName and the first one was taken instead.
        /// </summary>
        public bool DefaultedToInputDeviceZero { get; private set; }

        /// <summary>
        /// Selects the input device whose description holds RecordingDeviceProductName, else device 0.
        /// </summary>
        public void SetRecorderToReady()
        {
            CurrentInputDeviceID = 0;
            DefaultedToInputDeviceZero = true;
            if (!string.IsNullOrEmpty(RecordingDeviceProductName))
            {
                for (short device = 0; device < recorder.GetInputDevicesCount(); device++)
                {
                    if (recorder.GetInputDeviceDesc(device).IndexOf(RecordingDeviceProductName, StringComparison.OrdinalIgnoreCase) >= 0)
                    {
                        CurrentInputDeviceID = device;
                        DefaultedToInputDeviceZero = false;
                        break;
                    }
                }
            }
            Utility.AddToDiagnosticsLog("Inside AudioUtility.SetRecorderToReady device:" + CurrentInputDeviceID + " [" + recorder.GetInputDeviceDesc(CurrentInputDeviceID) + "] defaulted to zero:" + DefaultedToInputDeviceZero);
        }

        /// <summary>
        /// Readies the player on the output device (the display and its area are where a waveform would be drawn).
        /// </summary>
        public void SetPlaybackToReady(Control waveformDisplay, Rectangle waveformArea, short outputDeviceID)
        {
            player.InitSoundSystem(1, outputDeviceID);
            editor.OutputDeviceSet(outputDeviceID);
        }

        /// <summary>
        /// Sets the recording format (RecordingControl.SUPPORTED_RECORD_FORMAT) and the silence detection of the settings.
        /// </summary>
        public void SetRecordingFormats(IntPtr waveformHandle)
        {
            for (short format = 0; format < recorder.GetInputFormatsCount(); format++)
            {
                if (recorder.GetInputFormatDesc(format) == RecordingControl.SUPPORTED_RECORD_FORMAT)
                {
                    recorder.SetInputFormat(format);
                    break;
                }
            }

            SettingsManager settings = new SettingsManager(SettingsManager.AppSettingsPath);
            recorder.SilenceThreshold = (short)settings.GetSetting(UserSettingsEnum.SilenceThresholdLevel.ToString(), 0);
            int silenceTimeoutSeconds = settings.GetSetting(UserSettingsEnum.SilenceTimeoutSeconds.ToString(), 0);
            if (silenceTimeoutSeconds > 0)
            {
                recorder.SilenceMinLength = silenceTimeoutSeconds * 1000;
            }
        }

        private short FindOutputDevice()
        {
            string outputName = new SettingsManager(SettingsManager.AppSettingsPath).GetSetting(UserSettingsEnum.AudioOutputSource.ToString(), string.Empty);
            if (!string.IsNullOrEmpty(outputName))
            {
                for (short device = 0; device < recorder.GetOutputDevicesCount(); device++)
                {
                    if (recorder.GetOutputDeviceDesc(device).IndexOf(outputName, StringComparison.OrdinalIgnoreCase) >= 0)
                    {
                        return device;
                    }
                }
            }
            return 0;
        }
    }
}
