/*
 * Exposes a license's stored fields as properties and ties them to a machine fingerprint. Every
 * property getter here except UseMachineBinding calls LoadLicense before reading its backing field
 * or the Flags bitmask. Setters throw InvalidOperationException unless IsFrozen is true, and most
 * of them also set or clear a matching Flags bit so that Flags stays in step with the stored
 * value. The machine fingerprint is built from the machine name and is optionally hashed when
 * isAvailable is set. VerifyFingerprint compares it byte by byte with Token, and Dispose runs a
 * fixed sequence of release steps.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;
using System.ComponentModel;
using System.Windows.Forms;
using System.Text;

namespace Licensing {
    internal partial class AssemblyReference
    {
        /// <summary>
        /// This and the next three flag properties each read one Flags bit after LoadLicense, and
        /// their setters only set or clear that bit.
        /// </summary>
        public bool RefreshRequired
        {
            get { LoadLicense(); return (Flags & LicenseFlags.RefreshRequired) != 0; }
            set { if (!IsFrozen) throw new InvalidOperationException(StringTable.ReadString(7251)); if (value) Flags |= LicenseFlags.RefreshRequired; else Flags &= ~LicenseFlags.RefreshRequired; }
        }

        public bool IsRevoked
        {
            get { LoadLicense(); return (Flags & LicenseFlags.IsRevoked) != 0; }
            set { if (!IsFrozen) throw new InvalidOperationException(StringTable.ReadString(7251)); if (value) Flags |= LicenseFlags.IsRevoked; else Flags &= ~LicenseFlags.IsRevoked; }
        }

        public bool IsPerpetual
        {
            get { LoadLicense(); return (Flags & LicenseFlags.IsPerpetual) != 0; }
            set { if (!IsFrozen) throw new InvalidOperationException(StringTable.ReadString(7251)); if (value) Flags |= LicenseFlags.IsPerpetual; else Flags &= ~LicenseFlags.IsPerpetual; }
        }

        public bool IsBound
        {
            get { LoadLicense(); return (Flags & LicenseFlags.IsBound) != 0; }
            set { if (!IsFrozen) throw new InvalidOperationException(StringTable.ReadString(7251)); if (value) Flags |= LicenseFlags.IsBound; else Flags &= ~LicenseFlags.IsBound; }
        }

        /// <summary>
        /// Returns false as soon as LicenseKey or MachineId is null or empty, so VerifyKeyContainer
        /// is only reached when both are present.
        /// </summary>
        internal bool IsValid()
        {
            if (CodecUtilities.IsNullOrEmpty(LicenseKey) || CodecUtilities.IsNullOrEmpty(MachineId))
                return false;

            return CryptoHelper.VerifyKeyContainer(this, Payload);
        }

        #region Dispose

        public void Dispose() {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Cleanup runs only when disposing and Source is not CheckFlags.None. One catch wraps the
        /// whole sequence, so if an early step throws, the later steps are skipped silently.
        /// </summary>
        protected virtual void Dispose(bool disposing) {
            try {
                if (disposing && Source != CheckFlags.None)
                {
                    ReleaseJournal(true);
                    DisposeTimer();
                    ReleaseConnection();
                    ReleaseResources();
                    ReportUsage();
                }
            }
            catch { }
        }

        #endregion

        internal byte[] Blob
        {
            get { LoadLicense(); return Salt; }
            set
            {
                if (!IsFrozen)
                    throw new InvalidOperationException(StringTable.ReadString(7251));

                // A null value is allowed through, but an array longer than 255 bytes is rejected
                // before anything is stored.
                if (value != null && value.Length > 255)
                    throw new Exception(StringTable.ReadString(7336));

                Salt = CodecUtilities.TrimTrailingZeros(value);
                // The HasBlob bit follows the trimmed array, not the array that was passed in.
                if (!CodecUtilities.IsNullOrEmpty(Salt))
                    Flags |= LicenseFlags.HasBlob;
                else
                    Flags &= ~LicenseFlags.HasBlob;
            }
        }

        /// <summary>
        /// Checks Salt's length directly rather than the HasBlob bit in Flags.
        /// </summary>
        internal bool HasBlob {
            get {
                LoadLicense();
                return Salt != null && Salt.Length > 0;
            }
        }

        public ViewFlags State
        {
            get { LoadLicense(); return Provider; }
            set
            {
                if (!IsFrozen)
                    throw new InvalidOperationException(StringTable.ReadString(7251));

                Provider = value;
                // Any nonzero Provider sets StateSet. IsStateSet below compares against
                // ViewFlags.None instead of reading that bit.
                if (Provider != 0)
                    Flags |= LicenseFlags.StateSet;
                else
                    Flags &= ~LicenseFlags.StateSet;
            }
        }

        public bool IsStateSet
        {
            get { LoadLicense(); return Provider != ViewFlags.None; }
        }

        public DateTime Issued { get { LoadLicense(); return IssueDate; } }

        public long IssueFileTime
        {
            get
            {
                LoadLicense();
                // DateTime.MinValue is mapped to 0 because ToFileTime throws for dates before
                // 1601.
                if (IssueDate == DateTime.MinValue)
                    return 0L;

                return IssueDate.ToFileTime();
            }
            set
            {
                if (!IsFrozen)
                    throw new InvalidOperationException(StringTable.ReadString(7251));

                // The setter has no matching case, so 0 becomes the 1601 file-time epoch in local
                // time and does not become MinValue.
                IssueDate = DateTime.FromFileTime(value);
            }
        }

        public DateTime Expires
        {
            get { LoadLicense(); return ExpiryDate; }
            set
            {
                if (!IsFrozen)
                    throw new InvalidOperationException(StringTable.ReadString(7251));

                ExpiryDate = value;
                // DateTime.MaxValue stands for "no expiry" and clears HasExpiry. Every earlier
                // date sets the bit.
                if (ExpiryDate < DateTime.MaxValue)
                    Flags |= LicenseFlags.HasExpiry;
                else
                    Flags &= ~LicenseFlags.HasExpiry;
            }
        }

        public TimeSpan Lifetime2
        {
            get { LoadLicense(); return Lifetime; }
            set
            {
                if (!IsFrozen)
                    throw new InvalidOperationException(StringTable.ReadString(7251));

                Lifetime = value;
                // Only an exactly zero span clears HasLifetime, so negative spans still set it.
                if (Lifetime.Ticks == 0)
                    Flags &= ~LicenseFlags.HasLifetime;
                else
                    Flags |= LicenseFlags.HasLifetime;
            }
        }

        public bool HasLifetime { get { LoadLicense(); return (Flags & LicenseFlags.HasLifetime) != 0; } }

        /// <summary>
        /// Returns Limits.LastUsedDate only when the HasServerTime bit is set, and
        /// DateTime.MinValue otherwise.
        /// </summary>
        public DateTime ServerTime { get { LoadLicense(); return (Flags & LicenseFlags.HasServerTime) != 0 ? Limits.LastUsedDate : DateTime.MinValue; } }

        public bool HasExpiry { get { LoadLicense(); return (Flags & LicenseFlags.HasExpiry) != 0; } }

        public string DisplayName
        {
            get { LoadLicense(); return Owner2; }
            set
            {
                if (!IsFrozen)
                    throw new InvalidOperationException(StringTable.ReadString(7251));

                Owner2 = value;
                // Both null and "" clear HasDisplayName.
                if (Owner2 != null && Owner2.Length > 0)
                    Flags |= LicenseFlags.HasDisplayName;
                else
                    Flags &= ~LicenseFlags.HasDisplayName;
            }
        }

        public bool HasDisplayName {
            get { LoadLicense(); return (Flags & LicenseFlags.HasDisplayName) != 0; }
        }

        public byte[] FingerprintBytes
        {
            get { LoadLicense(); return Token; }
            set
            {
                if (!IsFrozen)
                    throw new InvalidOperationException(StringTable.ReadString(7251));

                // An empty array is stored as null, so Token is null whenever HasFingerprint is
                // clear.
                if (value == null || value.Length == 0)
                {
                    Token = null;
                    Flags &= ~LicenseFlags.HasFingerprint;
                }
                else
                {
                    Token = value;
                    Flags |= LicenseFlags.HasFingerprint;
                }
            }
        }

        public string FingerprintText
        {
            get
            {
                LoadLicense();

                // Returns "" when the flag is clear, so it never passes a null Token to
                // ToBase64String.
                if (HasFingerprint)
                    return Convert.ToBase64String(Token);
                else
                    return String.Empty;
            }
            set
            {
                if (!IsFrozen)
                    throw new System.InvalidOperationException(StringTable.ReadString(7251));

                // Null or empty input is ignored and does not clear an existing fingerprint,
                // unlike assigning an empty array to FingerprintBytes.
                if (value == null || value.Length == 0)
                    return;

                // Invalid Base64 throws FormatException here. Valid input goes through
                // FingerprintBytes, which checks IsFrozen again and updates HasFingerprint.
                byte[] foo = System.Convert.FromBase64String(value);
                FingerprintBytes = foo;
            }
        }

        public bool HasFingerprint { get { LoadLicense(); return (Flags & LicenseFlags.HasFingerprint) != 0; } }

        /// <summary>
        /// Does not call LoadLicense. Any exception, including a null Token, is stored in Errors
        /// under CheckFlags.Fingerprint and the method returns false.
        /// </summary>
        public virtual bool VerifyFingerprint()
        {
            try
            {
                byte[] fingerprint = GetMachineFingerprint();
                if (Token.Length != fingerprint.Length)
                    return (false);

                for (int i = 0; i < Token.Length; i++)
                    if (fingerprint[i] != Token[i])
                        return (false);

                return (true);
            }
            catch (Exception ex)
            {
                Errors[CheckFlags.Fingerprint] = ex;
                return (false);
            }
        }

        /// <summary>
        /// Has no IsFrozen guard and no LoadLicense call. It decides whether GetMachineFingerprint
        /// returns raw or hashed bytes, so a Token saved under one setting fails VerifyFingerprint
        /// under the other.
        /// </summary>
        public bool UseMachineBinding
        {
            get
            {
                return (isAvailable);
            }
            set
            {
                isAvailable = value;
            }
        }

        public virtual byte[] GetMachineFingerprint()
        {
            string machineName = String.Empty;
            // If reading the machine name throws, the fingerprint is built from an empty string.
            try { machineName = Environment.MachineName; } catch { }

            byte[] bytes = Encoding.UTF8.GetBytes(machineName);
            // When isAvailable is false, the raw UTF-8 bytes of the machine name are returned
            // unchanged.
            if (isAvailable)
                bytes = CryptoHelper.ComputeHash(bytes, 0x8003U);

            return (bytes);
        }

        [MethodImpl(MethodImplOptions.PreserveSig)]
        public string GetMachineIdentifier()
        {
            string identifier = String.Empty;

            byte[] fingerprint = GetMachineFingerprint();
            // An empty fingerprint yields "" rather than a Base64 string.
            if (CodecUtilities.IsNullOrEmpty(fingerprint))
                return identifier;

            identifier = Convert.ToBase64String(fingerprint);
            return (identifier);
        }

        /// <summary>
        /// Virtual hook that always allows running here, so derived types can override it.
        /// </summary>
        internal virtual bool CanRun()
        {
            return true;
        }
    }
}
