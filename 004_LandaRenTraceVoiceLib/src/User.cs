using System;
using System.Linq;
using System.IO;
using LandaRen.Core.Utilities;

namespace LandaRen.TraceVoice.Lib
{
    /// <summary>
    /// Object to create a User
    /// </summary>
    public class User
    {
        public string UserID { get; set; }
        public string FirstName { get; set; }
        public string LastName { get; set; }
        public string FullName { get; set; }
        public string HomeTeam { get; set; }

        /// <summary>
        /// Default empty user constructor
        /// </summary>
        public User()
        {
        }
    }

    /// <summary>
    /// Every path here is rebuilt on each call from the machine-wide common application data
    /// folder, so all Windows accounts on the machine share one tree, split by user ID under Users.
    /// </summary>
    public static class UserManager
    {
        /// <summary>
        /// This is the TraceVoice
        /// Parent folder BELOW C:\ProgramData\ (Create a TraceVoice folder here
        /// </summary>
        private const string PARENT_FOLDER_TRACEVOICE = "TraceVoice";

        /// <summary>
        /// This is a sub-folder below C:\ProgramData\TraceVoice
        /// </summary>
        private const string SUBFOLDER_USERS = "Users";

        /// <summary>
        /// This is a sub-folder below the User's Profile folder
        /// </summary>
        private const string SUBFOLDER_ARCHIVE = "Archive";

        /// <summary>
        /// This is a sub-folder below the User's Profile folder
        /// </summary>
        private const string SUBFOLDER_WORKING = "Working";

        /// <summary>
        /// The  TraceVoice folder object
        /// </summary>
        public static DirectoryInfo TraceVoiceDirectory
        {
            get
            {
                // Each call builds a fresh DirectoryInfo, so no folder state is cached between
                // calls.
                return new DirectoryInfo(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), PARENT_FOLDER_TRACEVOICE)).EnsureDirectoryExists();
            }
        }

        /// <summary>
        /// The Users folder Object
        /// </summary>
        public static DirectoryInfo UserDirectory
        {
            get
            {
                // Resolving this also resolves TraceVoiceDirectory first, so the parent is handled
                // before the Users folder.
                return new DirectoryInfo(Path.Combine(TraceVoiceDirectory.FullName, SUBFOLDER_USERS)).EnsureDirectoryExists();
            }
        }

        /// <summary>
        /// Get the Archive subfolder below the User's Profile
        /// </summary>
        /// <param name="userID">The User's unique ID</param>
        public static DirectoryInfo GetUserArchiveFolder(string userID)
        {
            // The archive folder sits beside Working inside the same per-user folder, so both stay
            // together when a user's folder is moved or removed.
            return new DirectoryInfo(Path.Combine(GetUserFolder(UserDirectory, userID).FullName, SUBFOLDER_ARCHIVE)).EnsureDirectoryExists();
        }

        /// <summary>
        /// Get the Working subfolder below the User's Profile
        /// </summary>
        /// <param name="userID">The User's unique ID</param>
        public static DirectoryInfo GetUserWorkingFolder(string userID)
        {
            return new DirectoryInfo(Path.Combine(GetUserFolder(UserDirectory, userID).FullName, SUBFOLDER_WORKING)).EnsureDirectoryExists();
        }

        /// <summary>
        /// Get the root directory of the User Profile
        /// </summary>
        /// <param name="userID">The User's unique ID</param>
        public static DirectoryInfo GetUserRootFolder(string userID)
        {
            // This wraps the per-user folder's path in a second DirectoryInfo and passes it
            // through EnsureDirectoryExists once more.
            return new DirectoryInfo(GetUserFolder(UserDirectory, userID).FullName).EnsureDirectoryExists();
        }

        /// <summary>
        /// The User's profile folder object
        /// </summary>
        /// <param name="directory">The Users Parent folder</param>
        /// <param name="userID">The User's Unique ID</param>
        public static DirectoryInfo GetUserFolder(this DirectoryInfo directory, string userID)
        {
            return new DirectoryInfo(Path.Combine(UserDirectory.FullName, userID)).EnsureDirectoryExists();
        }

        /// <summary>
        /// The User's Working Transaction file object
        /// </summary>
        public static FileInfo GetUserWorkingTransaction(string userID, string trackingNumber, int serverID)
        {
            // The name is the tracking number and server ID joined by an underscore. For example,
            // tracking "1001" and server 3 give 1001_3.wma. The .enc and _data.enc names use the
            // same stem, which keeps a recording tied to its copies by name alone.
            return new FileInfo(string.Format(@"{0}\{1}_{2}.wma", GetUserWorkingFolder(userID).FullName, trackingNumber, serverID));
        }

        /// <summary>
        /// The User's Working encrypted transaction object
        /// </summary>
        /// <param name="userID">The User's Unique ID</param>
        /// <param name="trackingNumber">The transaction's tracking number</param>
        /// <param name="serverID">The Server we will send to</param>
        public static FileInfo GetUserWorkingEncryptedTransaction(string userID, string trackingNumber, int serverID)
        {
            // This uses the same stem as the .wma recording, so one transaction for one server
            // always maps to one .enc name.
            return new FileInfo(string.Format(@"{0}\{1}_{2}.enc", GetUserWorkingFolder(userID).FullName, trackingNumber, serverID));
        }

        /// <summary>
        /// Get the User's working encrypted transaction files
        /// </summary>
        /// <param name="userID">The User's Unique ID</param>
        /// <param name="serverID">the Server we will send to</param>
        public static FileSystemInfo[] GetUserWorkingEncryptedTransactionFiles(string userID, int serverID)
        {
            // The server ID is anchored after the underscore and before the extension. For
            // example, server 3 matches 1001_3.enc but not 1003_5.enc or _data.enc files.
            return GetUserWorkingFolder(userID).GetFileSystemInfos(string.Format("*_{0}.enc", serverID));
        }

        /// <summary>
        /// Get the user's working encrypted data object for the selected transaction
        /// </summary>
        /// <param name="userID">The User's Unique ID</param>
        /// <param name="trackingNumber">The transaction's tracking number</param>
        /// <param name="serverID">the Server we will send to</param>
        public static FileInfo GetUserWorkingEncryptedData(string userID, string trackingNumber, int serverID)
        {
            // The _data suffix sits before the extension, so the name still ends in .enc and
            // shares the 1001_3 stem with the recording.
            return new FileInfo(string.Format(@"{0}\{1}_{2}_data.enc", GetUserWorkingFolder(userID).FullName, trackingNumber, serverID));
        }

        /// <summary>
        /// Get the User's working encrypted data files
        /// </summary>
        /// <param name="userID">The User's Unique ID</param>
        /// <param name="serverID">the Server we will send to</param>
        public static FileSystemInfo[] GetUserWorkingEncryptedDataFiles(string userID, int serverID)
        {
            // Results are ordered newest first by creation time. An empty folder gives an empty
            // array.
            return GetUserWorkingFolder(userID).GetFileSystemInfos(string.Format("*_{0}_data.enc", serverID)).OrderByDescending(fi => fi.CreationTime).ToArray<FileSystemInfo>();
        }

        /// <summary>
        /// Get the User's working encrypted data files
        /// </summary>
        /// <param name="userID">The User's Unique ID</param>
        /// <param name="serverID">the Server we will send to</param>
        /// <param name="numberToDisplay">the number of transactions to show the user</param>
        public static FileSystemInfo[] GetUserWorkingEncryptedDataFiles(string userID, int serverID, int numberToDisplay)
        {
            // Take keeps the first numberToDisplay of the newest-first list. Zero or a negative
            // count gives an empty array, and a count above the total returns every file.
            return GetUserWorkingFolder(userID).GetFileSystemInfos(string.Format("*_{0}_data.enc", serverID)).OrderByDescending(fi => fi.CreationTime).Take(numberToDisplay).ToArray<FileSystemInfo>();
        }




        /// <summary>
        /// The User's Appended transaction file object
        /// </summary>
        public static FileInfo GetUserWorkingAppendedTransaction(string userID, string trackingNumber, int serverID)
        {
            // The _Append suffix keeps an appended recording apart from the main 1001_3.wma, even
            // though they share the same stem.
            return new FileInfo(string.Format(@"{0}\{1}_{2}_Append.wma", GetUserWorkingFolder(userID).FullName, trackingNumber, serverID));
        }

        /// <summary>
        /// The Users Login Cache
        /// </summary>
        /// <param name="userID">The User's Unique ID</param>
        public static FileInfo GetUserLoginCacheFileName(string userID)
        {
            return new FileInfo(Path.Combine(GetUserRootFolder(userID).FullName, "login.enc"));
        }

        /// <summary>
        /// Gets the user's server cache
        /// </summary>
        /// <param name="userID">The user's unique ID from their profile</param>
        public static FileInfo GetUserServerCacheFileName(string userID)
        {
            // The cache and settings files below all sit in the per-user root, so they live next
            // to Working and Archive rather than inside them.
            return new FileInfo(Path.Combine(GetUserRootFolder(userID).FullName, "ServerCache.txt"));
        }

        /// <summary>
        /// Gets the user's custom fields cache
        /// </summary>
        /// <param name="userID">The user's unique ID from their profile</param>
        public static FileInfo GetUserCustomFieldsCacheFileName(string userID)
        {
            return new FileInfo(Path.Combine(GetUserRootFolder(userID).FullName, "CustomFieldsCache.txt"));
        }

        /// <summary>
        /// Gets the user's standard fields cache
        /// </summary>
        /// <param name="userID">The user's unique ID from their profile</param>
        public static FileInfo GetUserStandardFieldsCacheFileName(string userID)
        {
            return new FileInfo(Path.Combine(GetUserRootFolder(userID).FullName, "StandardFieldsCache.txt"));
        }

        /// <summary>
        /// Gets the user's insurance values cache
        /// </summary>
        /// <param name="userID">The user's unique ID from their profile</param>
        public static FileInfo GetUserInsuranceCacheFileName(string userID)
        {
            return new FileInfo(Path.Combine(GetUserRootFolder(userID).FullName, "InsuranceValuesCache.txt"));
        }

        /// <summary>
        /// Gets the user's settings file
        /// </summary>
        /// <param name="userID">The user's unique ID from their profile</param>
        public static FileInfo GetUserSettingsFileName(string userID)
        {
            return new FileInfo(Path.Combine(GetUserRootFolder(userID).FullName, "UserSettings.xml"));
        }

    }
}
