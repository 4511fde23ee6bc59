/*
 * Holds license state for the class and exchanges it with a remote license server. Status runs
 * Evaluate lazily while Source is still Unchecked. Each online operation builds a parallel pair of
 * field names (from StringTable) and values (the encrypted key, a Base64 machine signature and
 * MachineKey), sends them through PostRequest, and Decrypts the reply. Most operations set a bit
 * in Source before the call and store any exception in Errors under that bit. PostRequest needs
 * Notes as the base address, and the IsRegistered and ActivationCode setters accept writes only
 * while IsFrozen is true.
 */
using System;
using System.Security.Cryptography;
using System.Text;
using System.IO;
using System.Net;


namespace Licensing
{
    partial class AssemblyReference
    {
        /// <summary>
        /// Stops the connection's timer and drops the reference; if DeleteTimer throws, the
        /// exception is swallowed and connection keeps its old value.
        /// </summary>
        private void ReleaseConnection()
        {
            try
            {
                if (connection != null)
                {
                    connection.DeleteTimer();
                    connection = null;
                }
            }
            catch { }
        }

        /// <summary>
        /// When release is true, Release(1) runs before Close. One catch covers all three steps, so
        /// a throwing Release also skips Close and leaves journal set.
        /// </summary>
        private void ReleaseJournal(bool release)
        {
            try
            {
                if (journal != null)
                {
                    if (release)
                    {
                        journal.Release(1);
                    }
                    journal.Close();
                    journal = null;
                }

            }
            catch { }
        }
        /// <summary>
        /// Reading Status can trigger a full evaluation the first time, so it is not a plain field
        /// read.
        /// </summary>
        public virtual CheckFlags Status
        {
            get
            {
                UpdateStatus();

                return Source;
            }
        }
        /// <summary>
        /// Returns whatever was stored under that flag by the online methods, or null if the stored
        /// object is not an Exception.
        /// </summary>
        public System.Exception GetFailure(
                CheckFlags source)
        {
            return Errors[source] as Exception;
        }
        /// <summary>
        /// Evaluate runs only while Source equals Unchecked, and its returned flags are discarded
        /// here. Later calls do nothing unless Source goes back to Unchecked.
        /// </summary>
        internal void UpdateStatus()
        {
            if (Source == CheckFlags.Unchecked)
            {
                CheckFlags result = Evaluate();
            }
        }
        /// <summary>
        /// Created on first access through the virtual CreateSession and reused afterwards, so an
        /// override changes the provider used for the object's lifetime.
        /// </summary>
        internal LicenseProvider Limits
        {
            get
            {
                if (cachedProvider == null)
                {
                    cachedProvider = CreateSession();
                }
                return cachedProvider;
            }
        }
        internal virtual LicenseProvider CreateSession()
        {
            return new LicenseProvider(this);
        }
        /// <summary>
        /// Same lazy pattern as Limits: CreateCache runs once and the instance is kept.
        /// </summary>
        internal Cache Cache
        {
            get
            {
                if (cache == null)
                {
                    cache = CreateCache();
                }
                return cache;
            }
        }
        internal virtual Cache CreateCache()
        {
            return new Cache(this);
        }

        /// <summary>
        /// OnlineCheck is set before any network work, so it stays set in Source if the request,
        /// Decrypt or loading fails. The exception is then kept in Errors[OnlineCheck].
        /// </summary>
        private void ActivateLicense()
        {
            Source |= CheckFlags.OnlineCheck;
            try
            {

                // Names and values are parallel arrays that BuildQueryString pairs by index, so
                // entries must stay in the same order and count.
                string[] names = new string[] { 
                    StringTable.ReadString(7924),
                    StringTable.ReadString(7947),
                    StringTable.ReadString(7982),
                };
                string[] values = new string[] { 
                    Encrypt(LicenseKey),
                    Convert.ToBase64String(GetMachineSignature()),
                    MachineKey
                };
                string response = PostRequest(StringTable.ReadString(8015), names, values);
                if (!CodecUtilities.IsNullOrEmpty(response))
                {
                    response = Decrypt(response);
                    if (!CodecUtilities.IsNullOrEmpty(response))
                    {
                        // The decrypted reply is treated as a complete license text and loaded
                        // into a temporary instance bound to this MachineId before anything here
                        // changes.
                        AssemblyReference license = new AssemblyReference(
                            response,
                            MachineId
                            );
                        if (license != null)
                        {
                            if (license.LoadLicense())
                            {
                                // isLoaded is true only while CopyFrom runs, and during that time
                                // ReportUsage returns immediately.
                                isLoaded = true;

                                CopyFrom(license);
                                isLoaded = false;

                                // Assignment rather than OR replaces every bit, including
                                // OnlineCheck, with Valid before the license is saved and
                                // OnActivated fires.
                                Source = CheckFlags.Valid;
                                bool saved = Save();

                                OnActivated();
                            }
                        }
                    }
                }
            }
            catch (System.Exception ex)
            {
                Errors[CheckFlags.OnlineCheck] = ex;
            }
        }

        /// <summary>
        /// Sends the same request as ActivateLicense but only reports whether the reply loads as a
        /// license, without changing this instance. Nothing is caught here, so network, Decrypt and
        /// XML errors reach the caller.
        /// </summary>
        private bool ValidateLicense()
        {
            string[] names = new string[] { 
                    StringTable.ReadString(7924),
                    StringTable.ReadString(7947),
                    StringTable.ReadString(7982),
                };
            string[] values = new string[] { 
                    Encrypt(LicenseKey),
                    Convert.ToBase64String(GetMachineSignature()),
                    MachineKey
                };
            string response = PostRequest(StringTable.ReadString(8015), names, values);
            if (!CodecUtilities.IsNullOrEmpty(response))
            {
                response = Decrypt(response);
                if (!CodecUtilities.IsNullOrEmpty(response))
                {
                    AssemblyReference license = new AssemblyReference(
                            response,
                        MachineId
                        );
                    if (license != null)
                    {
                        if (license.LoadLicense())
                        {
                            return true;
                        }
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Uses a different action, and the decrypted reply must parse as a boolean. "true"
        /// replaces Source with Valid, and "false" leaves OnlineCheck set. Other text makes
        /// bool.Parse throw, and that exception is stored in Errors.
        /// </summary>
        private void RefreshStatus()
        {
            Source |= CheckFlags.OnlineCheck;
            try
            {
                string[] names = new string[] { 
                    StringTable.ReadString(7924),
                    StringTable.ReadString(7947),
                    StringTable.ReadString(7982),
                };
                string[] values = new string[] { 
                    Encrypt(LicenseKey),
                    Convert.ToBase64String(GetMachineSignature()),
                    MachineKey
                };
                string response = PostRequest(StringTable.ReadString(8032), names, values);
                if (!CodecUtilities.IsNullOrEmpty(response))
                {
                    response = Decrypt(response);
                    if (!CodecUtilities.IsNullOrEmpty(response))
                    {
                        bool valid = bool.Parse(response);
                        if (valid)
                        {
                            Source = CheckFlags.Valid;
                        }
                    }
                }
            }
            catch (System.Exception ex)
            {
                Errors[CheckFlags.OnlineCheck] = ex;
            }
        }
        /// <summary>
        /// Offline is set first and cleared only when the server answers true, so any failure or a
        /// false reply leaves it set. Exceptions are stored under Offline.
        /// </summary>
        private void ClearOfflineFlag()
        {
            Source |= CheckFlags.Offline;

            try
            {
                string[] names = new string[] { 
                    StringTable.ReadString(7924),
                    StringTable.ReadString(7947),
                    StringTable.ReadString(7982),
                };
                string[] values = new string[] { 
                    Encrypt(LicenseKey),
                    Convert.ToBase64String(GetMachineSignature()),
                    MachineKey
                };
                string response = PostRequest(StringTable.ReadString(8095), names, values);
                if (!CodecUtilities.IsNullOrEmpty(response))
                {
                    response = Decrypt(response);
                    if (!CodecUtilities.IsNullOrEmpty(response))
                    {
                        bool cleared = bool.Parse(response);

                        if (cleared)
                        {
                            Source &=
                                ~CheckFlags.Offline;

                        }
                    }
                }
            }
            catch (System.Exception ex)
            {
                Errors[CheckFlags.Offline] = ex;
            }
        }
        /// <summary>
        /// Does nothing while isLoaded is true or when RefreshRequired is clear. The reply is
        /// ignored and every exception is swallowed, including PostRequest's when Notes is empty.
        /// </summary>
        internal void ReportUsage()
        {
            if (isLoaded) return;

            try
            {

                if ((Flags & LicenseFlags.RefreshRequired) == 0)
                {
                    return;
                }

                string[] names = new string[] { 
                    StringTable.ReadString(7924),
                    StringTable.ReadString(7947),
                    StringTable.ReadString(7982),
                };
                string[] values = new string[] { 
                    Encrypt(LicenseKey),
                    Convert.ToBase64String(GetMachineSignature()),
                    MachineKey
                };
                string response = PostRequest(StringTable.ReadString(8126), names, values);
            }
            catch { }
        }
        public ScanMode Verify(
            string key)
        {
            return Verify(key, string.Empty);
        }

        /// <summary>
        /// Unlike the other calls, this sends the supplied key rather than LicenseKey and adds an
        /// encrypted owner as a fourth field. A malformed key returns Automatic without a request.
        /// A non-empty decrypted reply becomes LicensedTo and returns Disabled. Any other outcome,
        /// including an exception, returns Enabled.
        /// </summary>
        public ScanMode Verify(
                string key,
                string owner)
        {
            try
            {
                if (!IsValidKeyFormat(key)) return ScanMode.Automatic;

                string[] names = new string[] { 
                    StringTable.ReadString(8147),
                    StringTable.ReadString(7947),
                    StringTable.ReadString(8160),
                    StringTable.ReadString(7982),
                };
                string[] values = new string[] { 
                    Encrypt(key),
                    Convert.ToBase64String(GetMachineSignature()),
                    Encrypt(owner),
                    MachineKey
                };

                string response = PostRequest(StringTable.ReadString(8177), names, values);

                // Decrypt is applied even to an empty reply here, and only its result is checked.
                response = Decrypt(response);
                if (response != null)
                {
                    if (response.Length > 0)
                    {
                        LicensedTo = response;

                        return ScanMode.Disabled;
                    }
                }



            }
            catch { }

            return ScanMode.Enabled;
        }

        /// <summary>
        /// Called before Method, ContentType and the body are set, so an override can add settings
        /// such as timeouts or credentials, but its Method and ContentType are overwritten.
        /// </summary>
        public virtual void ConfigureRequest(HttpWebRequest request)
        {
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
        public string PostRequest(
            string action,
            string[] names,
            string[] values
            )
        {
            // Notes is the server base address. Without it the method throws before any network
            // activity.
            if ((Notes == null) ||
                (Notes.Length == 0))
                throw new InvalidOperationException(StringTable.ReadString(8206));


            // The action name becomes a path segment under Notes, so each operation posts to its
            // own endpoint.
            string url = CodecUtilities.AppendPathSegment(Notes, action);

            HttpWebRequest request = (HttpWebRequest)HttpWebRequest.Create(url);


            ConfigureRequest(request);

            request.Method = StringTable.ReadString(8342);
            request.ContentType = StringTable.ReadString(8351);

            string query = CodecUtilities.BuildQueryString(names, values);

            // Encoding.ASCII turns any non-ASCII character into '?'. ContentLength is the byte
            // count and must be set before the request stream is opened.
            byte[] body = System.Text.Encoding.ASCII.GetBytes(query);
            request.ContentLength = body.Length;

            // With an empty body the request stream is never opened, and the request goes out with
            // length zero.
            if (body.Length > 0)
            {
                Stream requestStream = request.GetRequestStream();
                requestStream.Write(body, 0, body.Length);
                requestStream.Close();
            }

            // HttpWebRequest.GetResponse throws a WebException for error statuses, and that
            // exception propagates to the caller.
            System.Net.WebResponse response = request.GetResponse();


            StreamReader reader = new StreamReader(response.GetResponseStream());
            string text = reader.ReadToEnd();

            // A non-empty reply must be XML, and only the document element's text is returned, so
            // a reply of <r>abc</r> yields "abc". Malformed XML is replaced by a generic
            // exception, and an empty reply comes back as an empty string.
            if (text.Length > 0)
            {
                try
                {
                    System.Xml.XmlDocument document = new System.Xml.XmlDocument();
                    document.LoadXml(text);
                    text = document.DocumentElement.InnerText;
                }
                catch
                {
                    throw new Exception(StringTable.ReadString(8418));
                }
            }

            return text;
        }

        /// <summary>
        /// The getter loads the license first (the result is ignored) and then tests the Registered
        /// bit. The setter throws unless IsFrozen is true.
        /// </summary>
        public bool IsRegistered
        {
            get
            {
                bool loaded = LoadLicense();

                return (Flags &
                    LicenseFlags.Registered) != 0;
            }
            set
            {
                if (!IsFrozen)
                {
                    throw new InvalidOperationException(StringTable.ReadString(7251));
                }
                if (value)
                {
                    Flags |= LicenseFlags.Registered;
                }
                else
                {
                    Flags &= ~LicenseFlags.Registered;
                }
            }
        }

        /// <summary>
        /// Backed by AssemblyLocation. The setter keeps HasActivationCode in step: a non-empty
        /// value sets it, while null or "" clears it.
        /// </summary>
        public string ActivationCode
        {
            get
            {
                bool loaded = LoadLicense();
                return AssemblyLocation;
            }
            set
            {
                if (!IsFrozen)
                {
                    throw new InvalidOperationException(StringTable.ReadString(7251));
                }
                AssemblyLocation = value;
                if (AssemblyLocation != null)
                {
                    if (AssemblyLocation.Length > 0)
                    {
                        Flags |=
                            LicenseFlags.HasActivationCode;
                        return;
                    }
                }
                Flags &=
                    ~LicenseFlags.HasActivationCode;
            }
        }

        /// <summary>
        /// Returns the stored activation code when HasActivationCode is set. Otherwise, when
        /// HashKey is not null, it serializes the license with VolatileFlags cleared and IsHashed
        /// set, then formats the result with HashKey. It returns an empty string when HashKey is
        /// null or when any step throws.
        /// </summary>
        public string ComputeFingerprint()
        {
            bool loaded = LoadLicense();

            try
            {
                if (
                    (Flags &
                    LicenseFlags.HasActivationCode) != 0
                    )
                {
                    return AssemblyLocation;
                }

                LicenseFlags savedFlags = Flags;

                try
                {
                    if (HashKey != null)
                    {
                        Flags &=
                            ~LicenseFlags.VolatileFlags;
                        Flags |=
                            LicenseFlags.IsHashed;

                        byte[] data = Serialize();

                        // The adjusted flags overwrite the first four bytes of the serialized data
                        // in the machine's byte order; data shorter than four bytes makes CopyTo
                        // throw, which yields an empty string.
                        byte[] flagBytes = BitConverter.GetBytes((int)Flags);

                        flagBytes.CopyTo(data, 0);

                        // The block length of Payload selects between the concatenated Base64 form
                        // and the text digest.
                        if (CryptoHelper.ReadBlockLength(Payload) != 64)
                        {
                            return CryptoHelper.ConcatenateToBase64(data, HashKey);

                        }
                        else
                        {
                            return CryptoHelper.ComputeTextDigest(data, HashKey);
                        }
                    }
                }
                finally
                {
                    // Restores the caller's Flags even after a return or exception, so the
                    // temporary IsHashed and cleared volatile bits never remain.
                    Flags = savedFlags;
                }
            }
            catch { }
            return string.Empty;
        }
    }
}
