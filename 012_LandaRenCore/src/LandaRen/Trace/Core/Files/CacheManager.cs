/*
 * Keeps the database records of locally cached media in step with the files on disk through one
 * shared instance. GetItem returns a record only while every file it points at still exists, and
 * otherwise deletes the record. AddCacheItem stores new records, and Cleanup ages out records and
 * stray files older than an hour. InvalidateCacheItem drops the records and files for one tracking
 * number and server on demand. Each call opens its own CacheManagerDataAccess with the connection
 * string read once when the instance is built.
 */
using System;
using System.Configuration;
using System.Linq;
using LandaRen.Core;
using LandaRen.Core.Files.DataAccess;
using System.IO;

namespace LandaRen.Trace.Core.Files
{
    #region Singleton Implementation

    /// <summary>
    /// Ensure only one instance of this class is instantiated at any one time. Implements
    /// the Singleton pattern as described on p.127 of the GOF book.
    /// </summary>
    sealed class CacheManager
    {
        private readonly string connectionString;
        /// <summary>
        /// Negative so that DateTime.Now.AddHours(CACHE_HOURS) yields a cutoff one hour in the
        /// past, e.g. 14:30 gives 13:30.
        /// </summary>
        private const int CACHE_HOURS = (-1);

        private static readonly CacheManager instance = new CacheManager();

        /// <summary>
        /// An explicit static constructor stops the type being marked beforefieldinit, so the
        /// instance is created on first use of the class rather than at an earlier point chosen by
        /// the runtime.
        /// </summary>
        static CacheManager() { }

        /// <summary>
        /// Reads the connection string from the configuration on instantiation.
        /// </summary>
        private CacheManager()
        {
            // If the masterVctWeb entry is missing, the indexer returns null and this throws; the
            // error surfaces as a TypeInitializationException on first access to Instance.
            connectionString = ConfigurationManager.ConnectionStrings["masterVctWeb"].ConnectionString;
        }

        /// <summary>
        /// Get an instance of the class
        /// </summary>
        public static CacheManager Instance
        {
            get { return instance; }
        }

        #endregion


        public CacheItem GetItem(int trackingNumber, int serverID)
        {
            CacheManagerDataAccess d = new CacheManagerDataAccess(connectionString);
            var cached = d.GetItems(trackingNumber, serverID);

            if (!cached.Any())
                return null;
            // When several records exist for the pair, only the first is checked and returned, but
            // the deletes below remove all of them.
            var item = cached.First();

            // Non-audio media are stored as one file named by CachedFileName, while Wma, Mp3 and
            // Wav keep their names in CachedAudioFileNames and are checked file by file below.
            if (item.MediaType != MediaTypeEnum.Wma && item.MediaType != MediaTypeEnum.Mp3 && item.MediaType != MediaTypeEnum.Wav)
            {
                if (File.Exists(item.GetFilePath()))
                    return item;
                d.DeleteItems(trackingNumber, serverID);
                return null;
            }
            foreach (string mediafile in item.GetAudioPaths())
            {
                // A single missing audio file invalidates the whole record, so a partial set is
                // never returned.
                if (!File.Exists(mediafile))
                {
                    d.DeleteItems(trackingNumber, serverID);
                    return null;
                }
            }
            return item;
        }

        public void AddCacheItem(CacheItem item)
        {
            CacheManagerDataAccess d = new CacheManagerDataAccess(connectionString);
            d.InsertItem(item);
        }

        /// <summary>
        /// Removes items older than one hour together with their files, then deletes
        /// files older than one hour from the local cache directory.
        /// </summary>
        public void Cleanup()
        {
            CacheManagerDataAccess d = new CacheManagerDataAccess(connectionString);
            var cachedItems = d.GetOlderItems(DateTime.Now.AddHours(CACHE_HOURS));

            // Row deletion sits outside the try, so each old record is removed even when its files
            // could not be deleted or IsDeletable is false.
            for (int i = 0; i < cachedItems.Count(); i++)
            {
                try
                {
                    // Records not marked deletable lose only their database row; their files stay
                    // on disk.
                    if (cachedItems[i].IsDeletable)
                    {
                        if(cachedItems[i].AudioFileCount > 0)
                        {
                            foreach(string file in cachedItems[i].GetAudioPaths())
                            {
                                if(File.Exists(file))
                                    File.Delete(file);
                            }
                        }
                        else
                        {
                            if (File.Exists(cachedItems[i].GetFilePath()))
                                File.Delete(cachedItems[i].GetFilePath());
                        }
                    }
                }
                catch
                {
                }

                d.DeleteItem(cachedItems[i].TrackerLocalCacheID);
            }

            //cleanup files in the local cache directory
            DirectoryInfo directoryInfo = new DirectoryInfo(MediaManager.LocalCacheFilesDirectory);
            // Also catches files that no longer have a record, judging age by creation time
            // against the same one-hour cutoff.
            var decodedFiles = (from r in directoryInfo.GetFiles() 
                                where r.CreationTime < DateTime.Now.AddHours(CACHE_HOURS) 
                                select r);
            try
            {
                foreach (FileInfo file in decodedFiles)
                {
                    file.Delete();
                }
            }
            catch
            {
            }

        }

        /// <summary>
        /// Used in cases where we must refresh the cached media (i.e. manual conversion)
        /// </summary>
        public void InvalidateCacheItem(int trackingNumber, int serverID)
        {
            CacheManagerDataAccess d = new CacheManagerDataAccess(connectionString);
            var cachedItems = d.GetItems(trackingNumber, serverID);

            // Rows are deleted before files, so even if a file delete throws and is swallowed,
            // later GetItem calls no longer find the record.
            d.DeleteItems(trackingNumber, serverID);

            for (int i = 0; i < cachedItems.Count(); i++)
            {
                try
                {
                    if (cachedItems[i].IsDeletable)
                    {
                        if (cachedItems[i].AudioFileCount > 0)
                        {
                            foreach (string file in cachedItems[i].GetAudioPaths())
                            {
                                if (File.Exists(file))
                                    File.Delete(file);
                            }
                        }
                        else
                        {
                            if (File.Exists(cachedItems[i].GetFilePath()))
                                File.Delete(cachedItems[i].GetFilePath());
                        }
                    }
                }
                catch
                {
                }
            }
        }
    }
}
