/*
 * Holds one local media cache record and converts its pipe-joined audio file names to and from
 * arrays and paths. SetOriginalFileNames and SetCachedFileNames join names with '|'. The ToArray
 * methods and GetAudioPaths split them again, and the Expanded properties re-join them with '; '
 * for display. GetFilePath and GetAudioPaths both root names in FilePath, so FilePath must be set
 * before either is called.
 */
#region

using System.Collections.ObjectModel;
using System.Collections.Generic;
using System;
using System.IO;
using System.Linq;

#endregion

namespace LandaRen.Trace.Core.Files
{
    [Serializable]
    public class CacheItem
    {
        //PROPERTIES==============================================================================
        public int TrackerLocalCacheID { get; set; }

        public int TrackingNumber { get; set; }

        public string FilePath { get; set; }

        public string CachedFileName { get; set; }

        public string OriginalFileName { get; set; }

        public MediaTypeEnum MediaType { get; set; }

        public DateTime DateAdded { get; set; }
        
        public bool IsDeletable { get; set; }

        public int ServerID { get; set; }

        public int AudioFileCount { get; set; }

        public string OriginalAudioFileNames { get; set; }

        public string CachedAudioFileNames { get; set; }

        //CONSTRUCTORS============================================================================

        public CacheItem()
        {
        }

        //METHODS=================================================================================
        #region PUBLIC

        public void SetOriginalFileNames(string[] fileNames)
        {
            // For example { "a.wav", "b.wav" } is stored as "a.wav|b.wav"; a name that itself
            // contains '|' would come back as two names after splitting.
            OriginalAudioFileNames = string.Join("|", fileNames);
        }

        public void SetCachedFileNames(string[] fileNames)
        {
            CachedAudioFileNames = string.Join("|", fileNames);
        }

        public string[] OriginalAudioFileNamesToArray()
        {
            // Throws NullReferenceException if the names were never set; an empty string gives a
            // one-element array holding an empty string.
            return OriginalAudioFileNames.Split("|".ToCharArray());
        }

        public string[] CachedAudioFileNamesToArray()
        {
            return CachedAudioFileNames.Split("|".ToCharArray());
        }

        //METHODS=============
        public string ExpandedOriginalAudioFileNames
        {
            get
            {
                // Unlike the ToArray methods, null or empty yields an empty string rather than
                // throwing; "a.wav|b.wav" becomes "a.wav; b.wav".
                if (OriginalAudioFileNames == null || OriginalAudioFileNames.Length == 0)
                    return string.Empty;

                return string.Join("; ", OriginalAudioFileNames.Split("|".ToCharArray()));
            }
        }

        public string ExpandedCachedAudioFileNames
        {
            get
            {
                if (CachedAudioFileNames == null || CachedAudioFileNames.Length == 0)
                    return string.Empty;

                return string.Join("; ", CachedAudioFileNames.Split("|".ToCharArray()));
            }
        }

        public string GetFilePath()
        {
            return Path.Combine(FilePath, CachedFileName);
        }

        public Collection<string> GetAudioPaths()
        {
            List<string> pathList = new List<string>();

            string[] fileArray = CachedAudioFileNames.Split("|".ToCharArray());

            // Reads only the first AudioFileCount names, so the count must not exceed the number
            // of stored names or indexing throws; extra names are ignored, and a count of zero
            // gives an empty collection.
            for (int i = 0; i < AudioFileCount; i++)
            {
                pathList.Add(Path.Combine(FilePath, fileArray[i]));
            }

            return new Collection<string>(pathList);
        }

        #endregion
    }
}
