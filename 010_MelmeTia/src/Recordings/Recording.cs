using System.IO;
using LandaRen.TraceVoice.Lib.Utilities;

namespace MelmeTia.Recordings
{
    /// <summary>
    /// One sound file: recorded through the recorder (the call), or loaded into the editor and played (the disclaimer).
    /// </summary>
    public class Recording
    {
        private readonly AudioSoundRecorder.AudioSoundRecorder recorder;
        private readonly AudioSoundEditor.AudioSoundEditor editor;

        public Recording(AudioSoundRecorder.AudioSoundRecorder recorder, AudioSoundEditor.AudioSoundEditor editor)
        {
            this.recorder = recorder;
            this.editor = editor;
            CurrentState = RecordingStateEnum.Stopped;
        }

        public RecordingStateEnum CurrentState { get; set; }

        public string Filename { get; set; }

        /// <summary>
        /// Loads the file into the editor for playing; a missing file is logged and leaves nothing loaded.
        /// </summary>
        public void Load()
        {
            if (string.IsNullOrEmpty(Filename) || !File.Exists(Filename))
            {
                Utility.AddToDiagnosticsLog("Inside Recording.Load file not found:" + Filename);
                return;
            }
            editor.LoadSound(Filename);
        }

        public void SetVolume(AudioDjStudio.AudioDjStudio player, short outputDeviceID, short volume)
        {
            player.SetOutputVolume(outputDeviceID, volume);
        }

        public void Play()
        {
            editor.PlaySound();
        }

        public void Record(short inputDeviceID, short inputChannel)
        {
            AudioSoundRecorder.enumErrorCodes result = recorder.StartRecording(inputDeviceID, inputChannel, Filename);
            if (result != AudioSoundRecorder.enumErrorCodes.ERR_NOERROR)
            {
                Utility.AddToDiagnosticsLog("ERROR Inside Recording.Record StartRecording returned:" + result + " for file:" + Filename);
                return;
            }
            CurrentState = RecordingStateEnum.Recording;
        }

        public void Stop()
        {
            recorder.Stop();
            CurrentState = RecordingStateEnum.Stopped;
        }

        /// <summary>
        /// Pauses a recording, or resumes a paused one.
        /// </summary>
        public void Pause()
        {
            if (CurrentState == RecordingStateEnum.Paused)
            {
                recorder.Resume();
                CurrentState = RecordingStateEnum.Recording;
            }
            else if (CurrentState != RecordingStateEnum.Stopped)
            {
                recorder.Pause();
                CurrentState = RecordingStateEnum.Paused;
            }
        }

        /// <summary>
        /// Encrypts the recorded file beside itself (.wma to .enc) and returns the encrypted file's path.
        /// </summary>
        public string Encrypt()
        {
            string encryptedFilename = Path.ChangeExtension(Filename, ".enc");
            Encryption.EncryptFile(Filename, encryptedFilename);
            return encryptedFilename;
        }
    }
}
