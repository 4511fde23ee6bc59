/*
 * Moves a transaction's files between its working folder and an archive folder, and records the
 * outcome in the transaction's archive status. ArchiveTransaction and UnarchiveTransaction each
 * reload TransactionArchiveData from the server's VoicertDb, work out both folders, and copy the
 * top-level files across. They delete the source files only after the whole copy succeeded. Both
 * public methods catch every exception, log it and return false. The private helpers read
 * TransactionArchiveData for their log entries, so it must be loaded before any of them runs.
 */
using System;
using System.Diagnostics;
using System.IO;
using LandaRen.Core.Exceptions;
using LandaRen.Core.Servers;
using LandaRen.Core.Transactions;
using LandaRen.Core.Utilities;
using LandaRen.Core.Archive.DataAccess;

namespace LandaRen.Core.Archive
{
    public class ArchiveJob
    {
        /// <summary>
        /// Supplies the VoicertDb connection for every archive status read and write, and is handed
        /// to Transaction to locate the working folder.
        /// </summary>
        private Server currentServer;

        public ArchiveJob(ArchiveProfile archiveProfile, Server currentserver)
        {
            this.JobArchiveProfile = archiveProfile;
            currentServer = currentserver;
        }

        /// <summary>
        /// Must be set before archiving or unarchiving; when it is null, both public methods log an
        /// error and return false.
        /// </summary>
        public ArchiveProfile JobArchiveProfile
        {
            get;
            set;
        }

        /// <summary>
        /// Replaced on every ArchiveTransaction or UnarchiveTransaction call, and read by the
        /// private helpers for the tracking number they log.
        /// </summary>
        public ArchiveData TransactionArchiveData 
        { 
            get; 
            set; 
        }

        public bool ArchiveTransaction(int trackingNumber, bool overrideHold)
        {
            string archiveFolder = string.Empty;
            try
            {
                if (this.JobArchiveProfile == null) throw new Exception("No archive profile found for targeted transaction: " + trackingNumber.ToString());

                TransactionArchiveData = ArchiveData.GetArchiveData(trackingNumber, currentServer.VoicertDb);

                // The hold check ignores case, so "hold" blocks too; only overrideHold lets a held
                // transaction through.
                if (TransactionArchiveData.ArchiveDateString.ToUpper() == "HOLD" && !overrideHold)
                {
                    throw new Exception(string.Format("Tracking number, {0}, has been placed on hold, and cannot be archived without the overrideHold parameter.",trackingNumber.ToString()));                    
                }

                archiveFolder = GetArchivePath(trackingNumber);
                
                if (!Directory.Exists(archiveFolder))
                    Directory.CreateDirectory(archiveFolder);

                var tran = new Transaction(currentServer);
                string transactionFolder = tran.GetTransactionFilePath(trackingNumber);

                // An empty working folder counts as success, so the date is stamped with nothing
                // copied. A missing working folder makes the copy helper fail, so the status
                // becomes NO_FILES.
                if (CopyTransactionFilesToArchiveLocation(transactionFolder, archiveFolder))
                {
                    // A delete failure here is only logged, so the date is still stamped and true
                    // returned even if some source files remain.
                    DeleteTransactionFiles(transactionFolder);
                    // The status becomes the current local date as an eight-digit yyyyMMdd string.
                    TransactionArchiveData.SetArchiveDateStatusValue(DateTime.Now.ToString("yyyyMMdd"), currentServer.VoicertDb);
                    return true;
                }
                else
                {
                    // Removes files the failed copy had already placed, so no partial archive
                    // remains; the folder itself stays.
                    DeleteArchiveFiles(archiveFolder);
                    TransactionArchiveData.SetArchiveDateStatusValue("NO_FILES", currentServer.VoicertDb);
                    return false;
                }

            }
            catch (Exception ex)
            {
                Log.LogEvent("ArvhieJob.ArchiveTransaction", string.Format("Tracking Number: {0}; Archive Folder: {1} Error: {2}",trackingNumber.ToString(), archiveFolder, ExceptionHelper.ExceptionAsText(ex)), "General", 1, 500, TraceEventType.Error);
                // This also runs after the hold rejection, since TransactionArchiveData is already
                // loaded then, but a held transaction keeps its HOLD status.
                if (TransactionArchiveData != null
                    && (overrideHold || !string.Equals(TransactionArchiveData.ArchiveDateString, "HOLD", StringComparison.OrdinalIgnoreCase)))
                {
                    TransactionArchiveData.SetArchiveDateStatusValue("NO_FILES", currentServer.VoicertDb);
                }
                return false;
            }
        }

        public bool UnarchiveTransaction(int trackingNumber, bool isFromTracker = true)
        {
            var archivePath = string.Empty;
            var transactionPath = string.Empty;

            try
            {
                if (this.JobArchiveProfile == null) throw new Exception("No archive profile found for targeted transaction: " + trackingNumber.ToString());

                TransactionArchiveData = ArchiveData.GetArchiveData(trackingNumber, currentServer.VoicertDb);
                archivePath = GetArchivePath(trackingNumber);

                var tran = new Transaction(currentServer);
                transactionPath = tran.GetTransactionFilePath(trackingNumber);

                // When the working folder is gone and the call comes from the tracker, nothing is
                // copied here; an unarchive command is queued in the database and that insert's
                // result is returned. With isFromTracker false, a missing working folder makes the
                // copy fail as soon as one file must go into it.
                if (!Directory.Exists(transactionPath) && isFromTracker)
                {
                    return ArchiveDataAccess.InsertInterprocUnarchiveCommand(trackingNumber, "Tracker", currentServer.VoicertDb);
                }

                // On a copy failure nothing is deleted and the status is left as it was, though
                // files copied before the failure stay in the working folder.
                if (CopyArchiveFilesToTransactionDirectory(archivePath, transactionPath))
                {
                    DeleteArchiveFiles(archivePath);
                    TransactionArchiveData.SetArchiveDateStatusValue("", currentServer.VoicertDb);
                    return true;
                }
                else
                {
                    return false;
                }

            }
            catch (Exception ex)
            {
                Log.LogEvent("ArvhieJob.UnarchiveTransaction", string.Format("Tracking Number: {0}; Archive Folder: {1}; Transaction Folder: {2} Error: {3}", trackingNumber.ToString(), archivePath, transactionPath, ExceptionHelper.ExceptionAsText(ex)), "General", 1, 500, TraceEventType.Error);
                return false;
            }
        }

        /// <summary>
        /// Copies only top-level files, not subfolders, and returns false at the first failed file,
        /// leaving earlier copies in place.
        /// </summary>
        private bool CopyTransactionFilesToArchiveLocation(string transactionFolder, string archiveFolder)
        {
            var sourceFilePath = string.Empty;
            var destinationFilePath = string.Empty;
            try
            {
                foreach (var file in Directory.GetFiles(transactionFolder, "*.*", SearchOption.TopDirectoryOnly))
                {
                    sourceFilePath = file;
                    destinationFilePath = Path.Combine(archiveFolder, Path.GetFileName(file));

                    // File.Copy without the overwrite flag throws when the target exists, so an
                    // existing file is deleted first; repeated runs replace earlier archive files
                    // of the same name.
                    if (File.Exists(destinationFilePath)) File.Delete(destinationFilePath);

                    File.Copy(file, destinationFilePath);
                }
                return true;
            }
            catch (Exception ex)
            {
                Log.LogEvent("ArvhieJob.CopyTrasactionFilesToArchiveLocation", string.Format("Tracking Number: {0}; Transaction File: {1}; Destination File: {2}; Error: {3}", 
                    TransactionArchiveData.TrackingNumber.ToString(), sourceFilePath, destinationFilePath, ex.ToString()), "General", 1, 500, TraceEventType.Error);
                return false;
            }
        }

        private bool CopyArchiveFilesToTransactionDirectory(string archiveFolder, string transactionFolder)
        {
            var sourceFilePath = string.Empty;
            var destinationFilePath = string.Empty;
            try
            {
                foreach (var file in Directory.GetFiles(archiveFolder, "*.*", SearchOption.TopDirectoryOnly))
                {
                    sourceFilePath = file;
                    destinationFilePath = Path.Combine(transactionFolder, Path.GetFileName(file));
                    
                    if (File.Exists(destinationFilePath)) File.Delete(destinationFilePath);

                    File.Copy(file, destinationFilePath);
                }
                return true;
            }
            catch (Exception ex)
            {
                Log.LogEvent("ArvhieJob.CopyArchiveFileToTransactionLocation", string.Format("Tracking Number: {0}; Archive File: {1}; Destination File: {2} Error: {3}", 
                    TransactionArchiveData.TrackingNumber.ToString(), sourceFilePath, destinationFilePath, ex.ToString()), "General", 1, 500, TraceEventType.Error);
                return false;
            }
        }

        /// <summary>
        /// Errors stop the loop and are only logged, so some files may remain and the caller gets
        /// no signal.
        /// </summary>
        private void DeleteTransactionFiles(string transactionFolder)
        {
            try
            {
                foreach (var file in Directory.GetFiles(transactionFolder, "*.*", SearchOption.TopDirectoryOnly))
                {
                    File.Delete(file);
                }
            }
            catch (Exception ex)
            {
                Log.LogEvent("ArvhieJob.DeleteTransactionFiles", string.Format("Tracking Number: {0}; Error: {1}", TransactionArchiveData.TrackingNumber.ToString(), ex.ToString()), "General", 1, 500, TraceEventType.Error);
            }
        }

        private void DeleteArchiveFiles(string archiveFolder)
        {
            try
            {
                foreach (var file in Directory.GetFiles(archiveFolder, "*.*", SearchOption.TopDirectoryOnly))
                {
                    File.Delete(file);
                }
            }
            catch (Exception ex)
            {
                Log.LogEvent("ArvhieJob.DeleteArchiveFiles", string.Format("Tracking Number: {0}; Error: {1}", TransactionArchiveData.TrackingNumber.ToString(), ex.ToString()), "General", 1, 500, TraceEventType.Error);
            }
        }

        /// <summary>
        /// Groups tracking numbers into thousand-wide subfolders. For 123456, integer division
        /// gives 123, so the path is RootDirectory\123000\123456; for 999 it is
        /// RootDirectory\0000\999. The separator in the middle is a literal backslash.
        /// </summary>
        private string GetArchivePath(Int64 trackingNumber)
        {
            return Path.Combine(this.JobArchiveProfile.RootDirectory, (trackingNumber / 1000).ToString() + "000\\" + trackingNumber.ToString());
        }
    }
}
