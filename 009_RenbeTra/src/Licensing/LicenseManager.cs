/*
 * Supplies component licenses and keeps trial usage data for the types registered with it.
 * EditorLicenseProvider maps each component type to an AssemblyReference. At design time it saves
 * a key taken from that reference into the license context; at run time it restores the key from
 * the context or from embedded resources of the registered assemblies. LicenseProvider and Cache
 * each wrap an AssemblyReference, load their state lazily on first access and write it back
 * through the same reference after each change. LicenseProvider keeps five fields in a fixed
 * 28-byte layout, while Cache stores its entries as separator-delimited UTF-8 text written by
 * LicenseKeyWriter and parsed by SplitEntries.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters.Binary;
using System.Text;

namespace Licensing
{
    /// <summary>
    /// License provider that looks up key storage per component type.
    /// </summary>
    [ComVisible(false)]
    internal class EditorLicenseProvider : System.ComponentModel.LicenseProvider
    {
        /// <summary>
        /// Static and shared by every provider instance, so a registration made anywhere is seen by
        /// every later GetLicense call.
        /// </summary>
        internal static Hashtable StorageByType = new Hashtable();
        /// <summary>
        /// Searched in the order added; adding the same assembly twice makes its resources be read
        /// twice.
        /// </summary>
        internal static ArrayList LicenseAssemblies = new ArrayList();

        public EditorLicenseProvider()
        {
        }

        public static void AddLicenseAssembly(Assembly assembly)
        {
            LicenseAssemblies.Add(assembly);
        }

        public static void RegisterStorage(Type type, AssemblyReference storage)
        {
            // Indexer assignment overwrites, so registering a type again replaces its storage
            // instead of throwing as Hashtable.Add would.
            StorageByType[type] = storage;
        }

        public static AssemblyReference GetStorage(Type type)
        {
            // An unregistered type yields null, because the Hashtable indexer returns null for a
            // missing key.
            return StorageByType[type] as AssemblyReference;
        }

        /// <summary>
        /// The design-time branch writes a key into the context so it can be saved with the build;
        /// the run-time branch reads a key back and copies it onto the registered reference.
        /// </summary>
        public override License GetLicense(LicenseContext context, Type type, object instance, bool allowExceptions)
        {
            try
            {
                AssemblyReference reference = StorageByType[type] as AssemblyReference;

                if (context.UsageMode == LicenseUsageMode.Designtime)
                {
                    if (reference == null)
                        return null;

                    // Loads the reference only while no licensee is known, so repeated design-time
                    // requests do not reload it.
                    if (CodecUtilities.IsNullOrEmpty(reference.LicensedTo))
                        reference.Load();

                    // A registered reference saves its computed fingerprint as the key; otherwise
                    // the licensee text itself is saved.
                    string key = reference.IsRegistered ? reference.ComputeFingerprint() : reference.LicensedTo;
                    context.SetSavedLicenseKey(type, key);
                    return new RuntimeLicense(reference);
                }

                // Run-time path: a key saved in the context takes precedence, and embedded
                // resources are searched only when it is empty.
                string savedKey = context.GetSavedLicenseKey(type, null);

                if (!CodecUtilities.IsNullOrEmpty(savedKey))
                {
                    reference.LicensedTo = savedKey;
                }
                else
                {
                    // Search the embedded license resources of the registered assemblies
                    foreach (Assembly assembly in LicenseAssemblies)
                    {
                        // Every matching resource is read in turn and each non-empty key
                        // overwrites LicensedTo, so the last match found wins.
                        foreach (string resourceName in assembly.GetManifestResourceNames())
                        {
                            // Lowercasing the name makes the suffix match ignore case.
                            if (!resourceName.ToLower().EndsWith(StringTable.ReadString(9697)))
                                continue;

                            Stream stream = assembly.GetManifestResourceStream(resourceName);
                            if (stream == null)
                                continue;

                            IFormatter formatter = new BinaryFormatter();
                            // Content that is not an object array gives null and the resource is
                            // skipped; the second element is expected to be a Hashtable keyed by
                            // assembly-qualified type name.
                            object[] contents = formatter.Deserialize(stream) as object[];
                            stream.Close();

                            if (contents == null)
                                continue;

                            Hashtable keys = (Hashtable)contents[1];
                            savedKey = keys[type.AssemblyQualifiedName] as string;

                            if (!CodecUtilities.IsNullOrEmpty(savedKey))
                                reference.LicensedTo = savedKey;
                        }
                    }
                }

                // A license wrapping the reference is returned even when no key was found, leaving
                // LicensedTo as it was.
                return new RuntimeLicense(reference);
            }
            catch
            {
                // Any failure during lookup, loading or deserializing yields null instead of an
                // exception, whatever allowExceptions says.
                return null;
            }
        }
    }

    /// <summary>
    /// Keeps trial usage statistics and detects a clock set backwards.
    /// </summary>
    internal class LicenseProvider
    {
        /// <summary>
        /// Upper bound for every counter, and the value the counters are pinned to when the clock
        /// is found set back; 32767 equals short.MaxValue.
        /// </summary>
        private const int MaxCount = 32767;

        /// <summary>
        /// Never assigned in this class, so it holds default(DateTime) and serves as the "no date"
        /// value.
        /// </summary>
        private static DateTime EmptyDate;

        internal AssemblyReference Storage;

        /// <summary>
        /// These defaults are used until LoadState runs; when storage holds no data they are
        /// written out as the initial state.
        /// </summary>
        private DateTime installDate = DateTime.Now;
        private DateTime lastUsedDate = EmptyDate;
        private int daysUsed = 0;
        private int launchCount = 0;
        private int sessionCount = 0;
        private bool loaded = false;

        internal bool DayIncremented = false;
        internal bool LaunchIncremented = false;
        /// <summary>
        /// -1 means not yet checked, 1 means rolled back and 0 means not; IsClockRolledBack caches
        /// the result so the check runs once per instance.
        /// </summary>
        internal int ClockRollbackState = -1;

        public LicenseProvider(AssemblyReference storage)
        {
            this.Storage = storage;
        }

        private void EnsureLoaded()
        {
            if (!loaded)
            {
                LoadState();
                loaded = true;
            }
        }

        internal DateTime InstallDate
        {
            get
            {
                EnsureLoaded();
                return installDate;
            }
        }

        internal DateTime LastUsedDate
        {
            get
            {
                EnsureLoaded();
                return lastUsedDate;
            }
        }

        internal int DaysUsed
        {
            get
            {
                EnsureLoaded();
                return daysUsed;
            }
            set
            {
                EnsureLoaded();
                daysUsed = value;
                SaveState();
            }
        }

        internal int LaunchCount
        {
            get
            {
                EnsureLoaded();
                return launchCount;
            }
            set
            {
                EnsureLoaded();
                launchCount = value;
                SaveState();
            }
        }

        internal int DaysSinceInstall
        {
            get
            {
                EnsureLoaded();
                // Counts calendar days with the install day as day 1: installed yesterday gives a
                // span of 1 and a result of 2. A future install date returns MaxCount.
                TimeSpan span = DateTime.Now.Date - InstallDate.Date;
                if (span.Days < 0)
                    return MaxCount;
                return span.Days + 1;
            }
            set
            {
                EnsureLoaded();
                // Setting 5 puts the install date five days back, which the getter then reports as
                // 6 because it counts the install day.
                installDate = DateTime.Now.AddDays(-value);
                SaveState();
            }
        }

        internal int SessionCount
        {
            get
            {
                EnsureLoaded();
                return sessionCount;
            }
            set
            {
                EnsureLoaded();
                sessionCount = value;
                SaveState();
            }
        }

        /// <summary>
        /// Does not clear ClockRollbackState or the increment flags.
        /// </summary>
        public void Reset()
        {
            installDate = DateTime.Now;
            lastUsedDate = EmptyDate;
            daysUsed = 0;
            launchCount = 0;
            sessionCount = 0;
            SaveState();
        }

        internal virtual bool SaveState()
        {
            byte[] data = ToArray();
            if (data != null)
                Storage.SaveState(data);
            // Returns false whether or not data was written.
            return false;
        }

        internal virtual void LoadState()
        {
            // Set before reading so the rollback check below, which calls EnsureLoaded, does not
            // re-enter LoadState.
            loaded = true;
            byte[] data = Storage.LoadState();
            if (data != null)
                SetData(data);
            else
                SaveState();

            // Once a rollback is detected, all three counters sit at MaxCount and the install date
            // becomes the empty value, but this pinned state is not saved here.
            if (IsClockRolledBack)
            {
                launchCount = MaxCount;
                daysUsed = MaxCount;
                sessionCount = MaxCount;
                installDate = EmptyDate;
            }
        }

        /// <summary>
        /// Reverses only the increments the most recent RecordUsage flagged; the flags are cleared,
        /// so a second call leaves the counters alone.
        /// </summary>
        internal void UndoLastIncrement()
        {
            if (DayIncremented)
            {
                DayIncremented = false;
                daysUsed--;
                lastUsedDate = installDate.AddDays(-1);
            }

            if (LaunchIncremented)
            {
                LaunchIncremented = false;
                launchCount--;
            }

            SaveState();
        }

        internal void RecordUsage()
        {
            // Nothing is counted or saved once a rollback has been detected.
            if (IsClockRolledBack)
                return;

            DateTime now = DateTime.Now;

            // Launches stop counting at MaxCount instead of overflowing.
            if (launchCount < MaxCount)
            {
                launchCount++;
                LaunchIncremented = true;
            }

            // A day is counted only on the first use of each calendar date: two launches on one
            // day add 2 to launchCount but 1 to daysUsed.
            if (now.Date != lastUsedDate.Date)
            {
                if (daysUsed < MaxCount)
                {
                    DayIncremented = true;
                    daysUsed++;
                }
                // The last-used date moves forward even when daysUsed is already at the cap.
                lastUsedDate = now;
            }

            SaveState();
        }

        internal bool IsClockRolledBack
        {
            get
            {
                if (ClockRollbackState == -1)
                    ClockRollbackState = HasClockRollback() ? 1 : 0;
                return ClockRollbackState == 1;
            }
        }

        /// <summary>
        /// Applies only when the storage reports IsPerpetual; otherwise it returns false. A
        /// rollback is a stored install or last-used date later than the current time.
        /// </summary>
        internal bool HasClockRollback()
        {
            EnsureLoaded();
            if (!Storage.IsPerpetual)
                return false;

            DateTime now = DateTime.Now;
            return installDate > now || lastUsedDate > now;
        }

        private byte[] ToArray()
        {
            // Layout: install file time at offset 0, last-used file time at 8, daysUsed at 16,
            // launchCount at 20, sessionCount at 24, for 28 bytes in BitConverter's machine byte
            // order.
            byte[] data = new byte[28];
            int offset = 0;

            byte[] bytes = BitConverter.GetBytes(installDate.ToFileTime());
            bytes.CopyTo(data, offset);
            offset += 8;

            bytes = BitConverter.GetBytes(lastUsedDate.ToFileTime());
            bytes.CopyTo(data, offset);
            offset += 8;

            bytes = BitConverter.GetBytes(daysUsed);
            bytes.CopyTo(data, offset);
            offset += 4;

            bytes = BitConverter.GetBytes(launchCount);
            bytes.CopyTo(data, offset);
            offset += 4;

            bytes = BitConverter.GetBytes(sessionCount);
            bytes.CopyTo(data, offset);
            offset += 4;

            return data;
        }

        /// <summary>
        /// Must read the same offsets as ToArray; data shorter than 28 bytes makes BitConverter
        /// throw.
        /// </summary>
        private void SetData(byte[] data)
        {
            int offset = 0;

            long fileTime = BitConverter.ToInt64(data, offset);
            installDate = DateTime.FromFileTime(fileTime);
            offset += 8;

            fileTime = BitConverter.ToInt64(data, offset);
            lastUsedDate = DateTime.FromFileTime(fileTime);
            offset += 8;

            daysUsed = BitConverter.ToInt32(data, offset);
            offset += 4;

            launchCount = BitConverter.ToInt32(data, offset);
            offset += 4;

            sessionCount = BitConverter.ToInt32(data, offset);
            offset += 4;
        }
    }

    /// <summary>
    /// Key/value entries kept in the license storage.
    /// </summary>
    internal class Cache
    {
        internal AssemblyReference Storage;
        /// <summary>
        /// Keys and values are strings once loaded, because SetData fills the table from parsed
        /// text.
        /// </summary>
        internal Hashtable Entries = new Hashtable();
        private bool loaded = false;

        public Cache(AssemblyReference storage)
        {
            this.Storage = storage;
        }

        private void EnsureLoaded()
        {
            if (!loaded)
            {
                Load();
                loaded = true;
            }
        }

        public void Flush()
        {
            Save();
        }

        internal virtual bool Save()
        {
            byte[] data = ToArray();
            // An empty table makes the writer return null, which is replaced by an empty array so
            // storage gets zero-length data rather than null.
            if (data == null)
                data = new byte[0];

            Storage.SaveCache(data);
            return false;
        }

        internal virtual void Load()
        {
            loaded = true;
            byte[] data = Storage.LoadCache();
            // Missing or empty data leaves the table unchanged.
            if (data != null && data.Length > 0)
                SetData(data);
        }

        internal void Commit()
        {
            Save();
        }

        internal void Initialize()
        {
            EnsureLoaded();
        }

        internal void Persist()
        {
            Save();
        }

        private byte[] ToArray()
        {
            LicenseKeyWriter writer = new LicenseKeyWriter();

            foreach (string key in Entries.Keys)
            {
                // Each entry is written as key then value, so parsing can take the parts two at a
                // time.
                writer.WriteString(key.ToString());
                object value = Entries[key];
                writer.WriteString(value != null ? value.ToString() : null);
            }

            return writer.ToArray();
        }

        private void SetData(byte[] data)
        {
            Entries.Clear();
            if (data == null)
                return;

            string text = Encoding.UTF8.GetString(data, 0, data.Length);
            ArrayList parts = SplitEntries(text);

            // Parts alternate key and value: six parts from three entries give Entries[p0]=p1,
            // Entries[p2]=p3, Entries[p4]=p5.
            for (int i = 0; i < parts.Count; i += 2)
                Entries[parts[i]] = parts[i + 1];
        }

        /// <summary>
        /// Splits on backtick and maps marker strings back. "a`b`" yields "a" and "b" with no
        /// trailing empty part; "`x" yields null and then "x", because a separator at the start of
        /// a part adds null.
        /// </summary>
        internal static ArrayList SplitEntries(string text)
        {
            ArrayList parts = new ArrayList();
            if (text == null || text.Length == 0)
                return parts;

            int position = 0;
            int start = position;

            while (position < text.Length)
            {
                int separator = text.IndexOf('`', position);

                if (separator == -1)
                {
                    string last = text.Substring(position, text.Length - position);
                    last = CodecUtilities.ReplaceWithPlaceholder(last);
                    parts.Add(last);
                    break;
                }

                // An escaped separator belongs to the current entry
                if (separator > 0 && text[separator - 1] == '~')
                {
                    // Only position advances while start stays put, so the escaped backtick and
                    // the text after it join the same part.
                    position = separator + 1;
                    continue;
                }

                if (separator == start)
                {
                    parts.Add(null);
                }
                else
                {
                    string part = text.Substring(start, separator - start);
                    part = CodecUtilities.ReplaceWithPlaceholder(part);

                    // String 9716 marks an empty value and 9719 stands for a value equal to 9716
                    // itself, mirroring the substitutions WriteString makes.
                    if (part == StringTable.ReadString(9716))
                        part = string.Empty;
                    else if (part == StringTable.ReadString(9719))
                        part = StringTable.ReadString(9716);

                    parts.Add(part);
                }

                position = separator + 1;
                start = position;
            }

            return parts;
        }
    }

    /// <summary>
    /// Writes separator-delimited strings into a buffer.
    /// </summary>
    internal class LicenseKeyWriter
    {
        internal MemoryStream Buffer;
        internal byte[] Data;
        /// <summary>
        /// Reused encoding buffer that grows to at least double its size; a 300-byte value grows it
        /// from 200 to 400 bytes.
        /// </summary>
        internal byte[] ScratchBuffer = new byte[200];

        internal LicenseKeyWriter()
        {
            Buffer = new MemoryStream();
        }

        private static byte[] SeparatorBytes = Encoding.UTF8.GetBytes(CodecUtilities.PlaceholderToken);
        private static byte[] EmptyMarkerBytes = Encoding.UTF8.GetBytes(StringTable.ReadString(9716));

        internal void WriteString(string value)
        {
            if (value == null)
            {
                // A null value is written as a separator alone, with no marker before it.
                Buffer.Write(SeparatorBytes, 0, SeparatorBytes.Length);
                return;
            }

            if (value.Length == 0)
            {
                // An empty string is written as the 9716 marker so it differs from null when read
                // back.
                Buffer.Write(EmptyMarkerBytes, 0, EmptyMarkerBytes.Length);
                Buffer.Write(SeparatorBytes, 0, SeparatorBytes.Length);
                return;
            }

            if (value.Length == 1 && value == StringTable.ReadString(9716))
                value = StringTable.ReadString(9719);

            value = CodecUtilities.RestorePlaceholderToken(value);

            int count = Encoding.UTF8.GetByteCount(value);
            if (count > ScratchBuffer.Length)
                ScratchBuffer = new byte[Math.Max(count, ScratchBuffer.Length * 2)];

            int written = Encoding.UTF8.GetBytes(value, 0, value.Length, ScratchBuffer, 0);
            Buffer.Write(ScratchBuffer, 0, written);
            Buffer.Write(SeparatorBytes, 0, SeparatorBytes.Length);
        }

        internal byte[] ToArray()
        {
            // Once produced or set, Data is returned unchanged, so later WriteString calls do not
            // alter the result.
            if (Data != null)
                return Data;

            // Nothing written yields null, which Cache.Save turns into an empty array.
            if (Buffer.Position == 0L)
                return null;

            Data = Buffer.ToArray();
            return Data;
        }

        internal void SetData(byte[] data)
        {
            // Replaces what ToArray returns without touching Buffer.
            Data = data;
        }
    }
}
