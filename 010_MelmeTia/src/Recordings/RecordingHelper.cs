using System;
using System.IO;
using LandaRen.TraceVoice.Lib;
using LandaRen.TraceVoice.Lib.Utilities;
using MelmeTia.localhost;

namespace MelmeTia.Recordings
{
    /// <summary>
    /// Uploads, saves and merges the recordings of the main window's user.
    /// </summary>
    public class RecordingHelper
    {
        private readonly TraceVoiceMain mainForm;

        public RecordingHelper(TraceVoiceMain mainForm)
        {
            this.mainForm = mainForm;
        }

        /// <summary>
        /// Uploads the recording's encrypted file (FTP, or REST where the login says so), then hands its index
        /// data to the TraceService; once the server has it, the data file is written back marked as saved.
        /// </summary>
        public void Save(RecordingInfoEventArgs recordingArgs, RecordingData recordingData)
        {
            FormUser formUser = mainForm.FormUserObj;
            Utility.AddToDiagnosticsLog("Inside RecordingHelper.Save tracking number:" + recordingArgs.TrackingNumber);

            FileInfo encryptedTransaction = UserManager.GetUserWorkingEncryptedTransaction(formUser.CurrentUser.UserID, recordingArgs.TrackingNumber, formUser.CurrentServer.ServerID);
            if (encryptedTransaction.Exists)
            {
                FtpFile(encryptedTransaction.FullName);
            }

            recordingData.TrackNo = recordingArgs.TrackingNumber;
            recordingData.UserID = formUser.CurrentUser.UserID;
            recordingData.UserHomeTeam = formUser.CurrentUser.HomeTeam;
            recordingData.ServerID = formUser.CurrentServer.ServerID;
            if (!string.IsNullOrEmpty(recordingArgs.RecordingDurationWithoutPauses))
            {
                recordingData.Duration = recordingArgs.RecordingDurationWithoutPauses;
            }
            if (!string.IsNullOrEmpty(recordingArgs.RecordingDurationWithPauses))
            {
                recordingData.DurationWithPauses = recordingArgs.RecordingDurationWithPauses;
            }

            RecordingData savedData = Utility.GetWebServiceInstance().SaveRecordingData(recordingData);
            if (savedData == null || !savedData.Succeeded)
            {
                Utility.AddToDiagnosticsLog("ERROR Inside RecordingHelper.Save server refused tracking number " + recordingArgs.TrackingNumber + ":" + (savedData == null ? string.Empty : savedData.ErrorCode));
                return;
            }

            recordingData.Succeeded = true;
            recordingData.SavedToServer = true;
            FileInfo dataFile = UserManager.GetUserWorkingEncryptedData(formUser.CurrentUser.UserID, recordingData.TrackNo, recordingData.ServerID);
            FileHelper.WriteBinaryToFile(Encryption.EncryptBytes(Encryption.SerializeObject(recordingData)), dataFile.FullName);
            Utility.AddToDiagnosticsLog("Finished RecordingHelper.Save tracking number:" + recordingData.TrackNo);
        }

        public void FtpFile(string filePath)
        {
            try
            {
                Utility.SendFileToServer(filePath, mainForm.FormUserObj);
            }
            catch (Exception ex)
            {
                Utility.AddToDiagnosticsLog("ERROR Inside RecordingHelper.FtpFile " + filePath + ":" + ex.Message);
            }
        }

        /// <summary>
        /// Appends the second recording to the first: the editor loads the first, and the main window's
        /// SoundLoadingDone and SoundExportDone handlers append the second, export, encrypt and upload.
        /// </summary>
        public void MergeRecordings(string firstFilePath, string secondFilePath, AudioSoundEditor.AudioSoundEditor editor)
        {
            if (!File.Exists(firstFilePath))
            {
                string encryptedFirst = Path.ChangeExtension(firstFilePath, ".enc");
                if (File.Exists(encryptedFirst))
                {
                    Encryption.DecryptFile(encryptedFirst, firstFilePath);
                }
            }

            mainForm.AppendFirstFilePath = firstFilePath;
            mainForm.AppendSecondFilePath = secondFilePath;
            mainForm.IsAppendingLoadingStep1Value = true;
            mainForm.IsAppendingLoadingStep2Value = false;
            editor.SetLoadingMode(AudioSoundEditor.enumLoadingModes.LOAD_MODE_NEW);
            AudioSoundEditor.enumErrorCodes result = editor.LoadSound(firstFilePath);
            if (result != AudioSoundEditor.enumErrorCodes.ERR_NOERROR)
            {
                mainForm.IsAppendingLoadingStep1Value = false;
                Utility.AddToDiagnosticsLog("ERROR Inside RecordingHelper.MergeRecordings loading " + firstFilePath + ":" + result);
            }
        }
    }
}
