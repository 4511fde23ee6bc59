/*
 * Keeps license text in one of three places chosen by Edition: a file beside the executable, a
 * registry value, or an embedded resource of the licensed assembly, which can only be read. Load,
 * Save and Delete each branch on EditionValue. The registry branches try the Email path first and
 * then the paths produced by GetParentPath. RunActivation decides whether to show an
 * ActivationForm, then takes the form's license back and saves it when it changed. Encrypt and
 * Decrypt depend on Protection and on Payload, which the Key setter decodes from base64. Setting
 * Edition or Key resets Source and Status2 and marks the object changed.
 */
using System;
using System.ComponentModel;
using System.IO;
using System.Reflection;
using System.Resources;
using System.Runtime.CompilerServices;
using System.Text;
using System.Windows.Forms;
using Microsoft.Win32;

namespace Licensing
{
    internal partial class AssemblyReference
    {
        /// <summary>
        /// Salt goes through CodecUtilities.CopyBytes and a non-null LicensedAssemblyName is
        /// cloned, so this instance does not share source's AssemblyName object; the other members
        /// are assigned directly, and MarkChanged(true) runs only after every field is set.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        public void CopyFrom2(AssemblyReference source)
        {
            Flags = source.Flags;
            Provider = source.Provider;
            Salt = CodecUtilities.CopyBytes(source.Salt);
            IssueDate = source.IssueDate;
            ExpiryDate = source.ExpiryDate;
            Token = source.Token;
            MaxRunsValue = source.MaxRunsValue;
            Owner2 = source.Owner2;
            HashKey = source.HashKey;
            MaxAgeValue = source.MaxAgeValue;
            MaxLaunchesValue = source.MaxLaunchesValue;
            MaxRecordsValue = source.MaxRecordsValue;
            MaxDevicesValue = source.MaxDevicesValue;
            MaxSessionsValue = source.MaxSessionsValue;
            DurationValue = source.DurationValue;
            CopiesValue = source.CopiesValue;
            CachedNotes = source.CachedNotes;
            Lifetime = source.Lifetime;
            LoadCount = source.LoadCount;
            LicensedAssemblyName = source.LicensedAssemblyName == null
                ? null
                : source.LicensedAssemblyName.Clone() as AssemblyName;
            MarkChanged(true);
        }

        public RenderMode Edition
        {
            get
            {
                return EditionValue;
            }
            // Applies the same reset as the Key setter: Source becomes None, Status2 becomes Idle,
            // and the object is marked changed.
            set
            {
                EditionValue = value;
                Source = CheckFlags.None;
                Status2 = ConnectionState.Idle;
                MarkChanged();
            }
        }

        /// <summary>
        /// Each block compares the same EditionValue, so at most one runs; any exception reaching
        /// the outer catch is swallowed, and the result is whatever loaded held at that moment,
        /// true only if text was read.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig)]
        public virtual bool Load()
        {
            bool loaded = false;
            try
            {
                if (EditionValue == RenderMode.Fast)
                {
                    // A missing file makes File.OpenText throw, which the outer catch turns into
                    // false; file and registry text pass through FilterSafeChars before reaching
                    // LicensedTo.
                    using (StreamReader reader = File.OpenText(FilePath))
                    {
                        LicensedTo = CodecUtilities.FilterSafeChars(reader.ReadToEnd());
                        loaded = true;
                    }
                }
                if (EditionValue == RenderMode.Balanced)
                {
                    // Starts at Email; an attempt that fails or throws is swallowed and the walk
                    // moves to GetParentPath(path), ending on success or when that returns null.
                    RegistryKey key = null;
                    string valueName = null;
                    string path = Email;
                    do
                    {
                        try
                        {
                            if (OpenRegistryKey(ref key, ref valueName, path, false))
                            {
                                using (key)
                                {
                                    object value = key.GetValue(valueName);
                                    // Byte arrays are decoded as UTF-8, the form Save writes;
                                    // plain string values are accepted too, and any other value
                                    // type leaves loaded false so the walk continues.
                                    if (value is byte[])
                                    {
                                        byte[] bytes = (byte[])value;
                                        LicensedTo = CodecUtilities.FilterSafeChars(Encoding.UTF8.GetString(bytes, 0, bytes.Length));
                                        loaded = true;
                                    }
                                    else if (value is string)
                                    {
                                        LicensedTo = CodecUtilities.FilterSafeChars((string)value);
                                        loaded = true;
                                    }
                                }
                            }
                        }
                        catch
                        {
                        }
                        if (loaded)
                        {
                            break;
                        }
                        path = GetParentPath(path);
                    } while (path != null);
                }
                if (EditionValue == RenderMode.Quality)
                {
                    // OwnerValue names the resource: without a comma it is a manifest resource
                    // read as ASCII, with a comma it is split into a base name and an entry name
                    // for a ResourceManager. CaptureCallerAssembly runs before LicensedAssembly is
                    // used.
                    string resourceName = OwnerValue;
                    CaptureCallerAssembly();
                    int comma = resourceName.IndexOf(',');
                    if (comma == -1)
                    {
                        Stream stream = LicensedAssembly.GetManifestResourceStream(resourceName);
                        if (stream != null)
                        {
                            // Unlike the file and registry branches, resource text is stored
                            // without FilterSafeChars.
                            StreamReader reader = new StreamReader(stream, Encoding.ASCII);
                            LicensedTo = reader.ReadToEnd();
                            reader.Close();
                            stream.Close();
                            loaded = true;
                        }
                    }
                    else
                    {
                        // For "A.B,Entry" the base name is "A.B" with the table string removed,
                        // and the entry name is "Entry".
                        string baseName = resourceName.Substring(0, comma);
                        baseName = baseName.Replace(StringTable.ReadString(8451), "");
                        string entryName = resourceName.Substring(comma + 1);
                        ResourceManager manager = new ResourceManager(baseName, LicensedAssembly);
                        // GetObject gives null when the entry is absent or not a string;
                        // LicensedTo then becomes null while loaded is still set.
                        LicensedTo = manager.GetObject(entryName) as string;
                        manager.ReleaseAllResources();
                        loaded = true;
                    }
                }
            }
            catch
            {
            }
            return loaded;
        }

        /// <summary>
        /// Gives one fallback step: a path starting with the first table string has that string
        /// replaced by the second; any other path yields null, ending the walk. String.Replace
        /// changes every occurrence of the string, not only the leading one.
        /// </summary>
        private string GetParentPath(string path)
        {
            if (path.StartsWith(StringTable.ReadString(8472)))
            {
                return path.Replace(StringTable.ReadString(8472), StringTable.ReadString(8493));
            }
            return null;
        }

        /// <summary>
        /// Writes LicenseKey rather than LicensedTo; file and registry failures are swallowed and
        /// reported as false.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig)]
        public virtual bool Save()
        {
            bool saved = false;
            try
            {
                if (EditionValue == RenderMode.Fast)
                {
                    // File.CreateText overwrites an existing file or creates a new one.
                    using (StreamWriter writer = File.CreateText(FilePath))
                    {
                        writer.Write(LicenseKey);
                        saved = true;
                    }
                }
                if (EditionValue == RenderMode.Balanced)
                {
                    RegistryKey key = null;
                    string valueName = null;
                    string path = Email;
                    do
                    {
                        try
                        {
                            // Opening with writable set to true goes through CreateSubKey, so
                            // missing keys along the path are created before the value is written
                            // as UTF-8 bytes.
                            if (OpenRegistryKey(ref key, ref valueName, path, true))
                            {
                                using (key)
                                {
                                    byte[] bytes = Encoding.UTF8.GetBytes(LicenseKey);
                                    key.SetValue(valueName, bytes);
                                    saved = true;
                                }
                            }
                        }
                        catch
                        {
                        }
                        if (saved)
                        {
                            break;
                        }
                        path = GetParentPath(path);
                    } while (path != null);
                }
                if (EditionValue == RenderMode.Quality)
                {
                    // Embedded resources cannot be written; the outer catch absorbs this
                    // exception, so Save returns false for this edition.
                    throw new InvalidOperationException(StringTable.ReadString(8548));
                }
            }
            catch
            {
            }
            return saved;
        }

        /// <summary>
        /// Reports true only when something was removed or the registry delete call completed; the
        /// resource edition does nothing and returns false.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig)]
        public virtual bool Delete()
        {
            bool deleted = false;
            try
            {
                if (EditionValue == RenderMode.Fast)
                {
                    try
                    {
                        if (File.Exists(FilePath))
                        {
                            File.Delete(FilePath);
                            deleted = true;
                        }
                    }
                    catch
                    {
                    }
                }
                if (EditionValue == RenderMode.Balanced)
                {
                    RegistryKey key = null;
                    string valueName = null;
                    string path = Email;
                    do
                    {
                        try
                        {
                            // The writable open creates the key if it is absent, and DeleteValue
                            // with throwOnMissingValue false does not throw on a missing value, so
                            // success here does not mean a value existed.
                            if (OpenRegistryKey(ref key, ref valueName, path, true))
                            {
                                using (key)
                                {
                                    key.DeleteValue(valueName, false);
                                    deleted = true;
                                }
                            }
                        }
                        catch
                        {
                        }
                        if (deleted)
                        {
                            break;
                        }
                        path = GetParentPath(path);
                    } while (path != null);
                }
            }
            catch
            {
            }
            return deleted;
        }

        /// <summary>
        /// For an executable at C:\App\tool.exe this gives C:\App\tool followed by the table
        /// suffix; any failure returns an empty string.
        /// </summary>
        private string BuildDefaultFilePath()
        {
            try
            {
                string path = Application.ExecutablePath;
                string name = Path.GetFileNameWithoutExtension(path);
                path = Path.GetDirectoryName(path);
                path = Path.Combine(path, name + StringTable.ReadString(8661));
                return path;
            }
            catch
            {
            }
            return string.Empty;
        }

        private string BuildDefaultRegistryPath()
        {
            try
            {
                // MachineId is converted by BytesToGuidString and wrapped between two table
                // strings; on failure the result is empty.
                string path = CodecUtilities.BytesToGuidString(MachineId);
                path = StringTable.ReadString(8678) + path + StringTable.ReadString(8701);
                return path;
            }
            catch
            {
            }
            return string.Empty;
        }

        public string FilePath
        {
            get
            {
                // An empty result from BuildDefaultFilePath is stored as is, so the default is
                // rebuilt on every get until it succeeds.
                if (ProductNameValue == null || ProductNameValue.Length == 0)
                {
                    ProductNameValue = BuildDefaultFilePath();
                }
                return ProductNameValue;
            }
            set
            {
                ProductNameValue = value;
            }
        }

        public string Owner
        {
            get
            {
                return OwnerValue;
            }
            set
            {
                OwnerValue = value;
            }
        }

        /// <summary>
        /// The caller receives the opened hive subkey through key and must dispose it, as the
        /// callers' using blocks do; false means no usable key.
        /// </summary>
        private bool OpenRegistryKey(ref RegistryKey key, ref string valueName, string path, bool writable)
        {
            try
            {
                // The backslash test runs on the full string before any '@' part is removed.
                int slash = path.LastIndexOf('\\');
                if (slash == -1)
                {
                    return false;
                }
                // Text after the last '@' becomes the value name, and no '@' selects the key's
                // default value. For example, "X\Software\App@Lic" gives the value "Lic" under
                // "X\Software\App".
                int at = path.LastIndexOf('@');
                if (at == -1)
                {
                    valueName = string.Empty;
                }
                else
                {
                    valueName = path.Substring(at + 1);
                    path = path.Substring(0, at);
                }
                // The first prefix that matches picks the hive, and the fixed number of leading
                // characters is cut off; a path with no known prefix fails.
                if (path.StartsWith(StringTable.ReadString(8732)))
                {
                    key = Registry.LocalMachine;
                    path = path.Substring(5);
                }
                else if (path.StartsWith(StringTable.ReadString(8741)))
                {
                    key = Registry.ClassesRoot;
                    path = path.Substring(5);
                }
                else if (path.StartsWith(StringTable.ReadString(8750)))
                {
                    key = Registry.CurrentUser;
                    path = path.Substring(5);
                }
                else if (path.StartsWith(StringTable.ReadString(8759)))
                {
                    key = Registry.Users;
                    path = path.Substring(4);
                }
                else
                {
                    return false;
                }
                if (writable)
                {
                    key = key.CreateSubKey(path);
                }
                else
                {
                    // A read-only open returns null for a missing key, which makes the method
                    // return false.
                    key = key.OpenSubKey(path, false);
                }
                return key != null;
            }
            catch
            {
            }
            return false;
        }

        public string Email
        {
            get
            {
                // Email holds the registry path and falls back to BuildDefaultRegistryPath while
                // empty, just as FilePath does.
                if (EmailValue == null || EmailValue.Length == 0)
                {
                    EmailValue = BuildDefaultRegistryPath();
                }
                return EmailValue;
            }
            set
            {
                EmailValue = value;
            }
        }

        public string Key
        {
            get
            {
                return MachineId;
            }
            // Null or empty input throws before any change; otherwise status is reset before
            // decoding, so even undecodable input leaves Source and Status2 reset.
            set
            {
                if (CodecUtilities.IsNullOrEmpty(value))
                {
                    throw new ArgumentException(StringTable.ReadString(8766));
                }
                Source = CheckFlags.None;
                Status2 = ConnectionState.Idle;
                MarkChanged();
                try
                {
                    if (value == null)
                    {
                        value = string.Empty;
                    }
                    value = value.Trim();
                    // A string that decodes to bytes sets both Payload and the trimmed MachineId;
                    // invalid base64 clears Payload and leaves MachineId unchanged, and input that
                    // decodes to zero bytes changes neither.
                    byte[] bytes = Convert.FromBase64String(value);
                    if (!CodecUtilities.IsNullOrEmpty(bytes))
                    {
                        Payload = bytes;
                        MachineId = value;
                    }
                }
                catch
                {
                    Payload = null;
                }
            }
        }

        [MethodImpl(MethodImplOptions.PreserveSig)]
        public virtual bool Activate(string title, string message)
        {
            // Uses ToggleState.Off as the form mode.
            return Activate(title, message, ToggleState.Off);
        }

        [MethodImpl(MethodImplOptions.PreserveSig)]
        public virtual bool Activate(string title, string message, ToggleState mode)
        {
            ActivationForm form = new ActivationForm(this);
            form.Title = title;
            form.Message = message;
            form.Mode = mode;
            return RunActivation(form);
        }

        [MethodImpl(MethodImplOptions.PreserveSig)]
        public virtual bool Activate(ActivationForm form)
        {
            return RunActivation(form);
        }

        /// <summary>
        /// With mode 0, returns true without showing the dialog unless activation is required or a
        /// permitted trial is running.
        /// </summary>
        internal bool RunActivation(ActivationForm form)
        {
            if (form.Mode == 0 && !RequiresActivation() && !(form.AllowTrial && IsTrial))
            {
                return true;
            }
            UpdateStatus();
            form.ShowDialog();
            // After the modal dialog closes, this counts as success when it was not cancelled and
            // neither condition on form.License holds; the form's license is copied in and saved
            // only when its LicensedTo differs from the current value.
            if (form.DialogResult != DialogResult.Cancel
                && !form.License.IsActivated()
                && !(form.AllowTrial && form.License.IsTrial && DateTime.Now > form.License.TrialEnd))
            {
                if (LicensedTo != form.License.LicensedTo)
                {
                    CopyFrom(form.License);
                    Save();
                }
                return true;
            }
            // On the failure path Limits.Enforce runs only if this instance is not activated
            // either.
            if (!IsActivated())
            {
                Limits.Enforce();
            }
            return false;
        }

        [MethodImpl(MethodImplOptions.PreserveSig)]
        public bool RequiresActivation()
        {
            // LoadLicense runs first, so the result reflects freshly loaded state; any Status2
            // other than Closed counts as requiring activation, even when the flag is clear.
            LoadLicense();
            if (Status2 != ConnectionState.Closed)
            {
                return true;
            }
            return (Flags & LicenseFlags.ActivationRequired) != 0;
        }

        [MethodImpl(MethodImplOptions.PreserveSig)]
        public bool IsActivated()
        {
            // A nonzero Status alone is enough; otherwise the Activated bit in Source decides.
            if (Status != 0)
            {
                return true;
            }
            return (Source & CheckFlags.Activated) != 0;
        }

        public LoadPhase Protection
        {
            get
            {
                return level;
            }
            set
            {
                level = value;
            }
        }

        [MethodImpl(MethodImplOptions.PreserveSig)]
        public string Encrypt(string text)
        {
            // At the Complete level text passes through unchanged; empty or null input gives an
            // empty string at any other level.
            if (level == LoadPhase.Complete)
            {
                return text;
            }
            if (CodecUtilities.IsNullOrEmpty(text))
            {
                return string.Empty;
            }
            // Encoding.ASCII turns characters outside ASCII into '?', so such text does not
            // survive the round trip.
            byte[] data = Encoding.ASCII.GetBytes(text);
            if (level == 0)
            {
                // At level 0 the output is base64 of a hash of the plaintext followed by the
                // ciphertext made with Payload as the key; Decrypt expects that hash to take the
                // first 16 bytes.
                byte[] hash = CryptoHelper.ComputeHash(data, 32771u);
                byte[] cipher = CipherProvider.Encrypt(data, Payload);
                byte[] combined = CodecUtilities.ConcatArrays(new byte[][] { hash, cipher });
                return Convert.ToBase64String(combined);
            }
            // Other levels only transform the bytes in place with InvertByteBuffer before base64
            // encoding, so no key is involved.
            CodecUtilities.InvertByteBuffer(data);
            return Convert.ToBase64String(data);
        }

        [MethodImpl(MethodImplOptions.PreserveSig)]
        public string Decrypt(string text)
        {
            if (level == LoadPhase.Complete)
            {
                return text;
            }
            if (CodecUtilities.IsNullOrEmpty(text))
            {
                return string.Empty;
            }
            string result = null;
            // Input that is not valid base64 throws FormatException, because no catch surrounds
            // this call.
            byte[] data = Convert.FromBase64String(text);
            if (level == 0)
            {
                byte[] hash;
                byte[] cipher;
                // Splits the buffer at byte 16, decrypts the remainder with Payload, and rehashes
                // the plaintext; the text is returned only if the first 16 bytes match, otherwise
                // the result is null.
                CodecUtilities.SplitBytesAt(data, out hash, out cipher, 16);
                byte[] plain = CipherProvider.Decrypt(cipher, Payload);
                byte[] check = CryptoHelper.ComputeHash(plain, 32771u);
                if (CodecUtilities.RangesEqual(hash, 0, check, 0, 16))
                {
                    result = Encoding.ASCII.GetString(plain, 0, plain.Length);
                }
                return result;
            }
            // Reverses the non-keyed branch of Encrypt by applying InvertByteBuffer to the decoded
            // bytes before reading them as ASCII.
            CodecUtilities.InvertByteBuffer(data);
            return Encoding.ASCII.GetString(data, 0, data.Length);
        }
    }
}
