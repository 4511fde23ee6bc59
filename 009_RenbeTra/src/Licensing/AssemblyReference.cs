/*
 * Holds a license's key, limits and usage counters, and validates it lazily. Most getters first
 * call LoadLicense, which runs Validate once and caches the outcome in Status2 until LicensedTo is
 * set or ResetLicense is called. The limit setters only work when IsFrozen is true. Each one
 * stores the value and sets or clears a matching bit in Flags, so the Has* properties report
 * whether a real limit is in force. The Remaining* properties subtract the tracked usage from the
 * limit and clamp the result at zero.
 */
using System;
using System.Collections;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Threading;
namespace Licensing {
    [Guid("D5C6A29A-0399-46ad-880C-33F3A8A5B19F"), ClassInterface(ClassInterfaceType.AutoDual), ComVisible(true)]
    internal partial class AssemblyReference {
        private const string LicenseWriteErrorMessage =
            "Setting a license property is not allowed.";
        internal const int FormatVersion = 37;
        internal string LicenseKey;
        internal string Notes;
        internal byte[] Payload;
        internal LicenseFlags Flags;
        /// <summary>
        /// Cached result of LoadLicense. Idle means not checked yet, Closed means Validate returned
        /// true, Invalid means it returned false, and Active means it threw.
        /// </summary>
        internal ConnectionState Status2;
        /// <summary>
        /// Each limit below uses Int16.MaxValue as its "no limit" value, except CopiesValue, whose
        /// neutral value is 1. The setters compare against these values to decide whether the Flags
        /// bit is on.
        /// </summary>
        internal short CopiesValue;
        internal short MaxDevicesValue;
        internal short MaxSessionsValue;
        internal short DurationValue;
        internal short MaxRunsValue;
        internal short MaxAgeValue;
        internal short MaxLaunchesValue;
        internal short MaxRecordsValue;
        internal byte[] Salt;
        internal ViewFlags Provider;
        internal DateTime IssueDate;
        internal DateTime ExpiryDate;
        internal TimeSpan Lifetime;
        internal string Owner2;
        internal byte[] Token;
        private bool isLoaded = false;
        internal HookOptions ValidationState = HookOptions.AllOptions;
        internal RenderMode EditionValue = RenderMode.Fast;
        internal string ProductNameValue = string.Empty;
        internal string OwnerValue = string.Empty;
        internal string EmailValue = string.Empty;
        internal string MachineId = string.Empty;
        private LoadPhase level = LoadPhase.Pending;
        private string MachineKey = string.Empty;
        private EventHandler licenseChangedHandler;
        private NativeTimer changedCallback;
        private EventHandler validationHandler;
        private NativeTimer connection;
        private SemaphoreWaitHandle journal;
        internal CheckFlags Source;
        internal int LoadCount = 0;
        /// <summary>
        /// Runs the parameterless constructor first, so all defaults are in place before Key is
        /// assigned.
        /// </summary>
        public AssemblyReference(string machineId)
            : this() {
            this.Key = machineId;
        }
        /// <summary>
        /// Chains through the machineId constructor, so Key is assigned before LicensedTo. The
        /// LicensedTo setter then rejects the key or resets the cached validation state.
        /// </summary>
        public AssemblyReference(string licenseKey, string machineId)
            : this(machineId) {
            this.LicensedTo = licenseKey;
        }
        /// <summary>
        /// Passes string.Empty as the detail. For the Fast, Balanced and Quality editions, that
        /// empty string is still assigned to FilePath, Email or Owner.
        /// </summary>
        public AssemblyReference(RenderMode edition, string machineId)
            : this(edition, string.Empty, machineId) {
        }
        /// <summary>
        /// The detail string goes to one property chosen by edition: Fast sets FilePath, Balanced
        /// sets Email, Quality sets Owner. Any other edition ignores the detail.
        /// </summary>
        public AssemblyReference(RenderMode edition, string detail, string machineId)
            : this() {
            this.Edition = edition;
            if (edition == RenderMode.Fast) {
                this.FilePath = detail;
            }
            if (edition == RenderMode.Balanced) {
                this.Email = detail;
            }
            if (edition == RenderMode.Quality) {
                this.Owner = detail;
            }
            this.Key = machineId;
        }
        /// <summary>
        /// Starts with no dates limit (MinValue to MaxValue), no salt or token, and Status2 Idle,
        /// so the first property read triggers validation.
        /// </summary>
        public AssemblyReference() {
            this.Provider = ViewFlags.None;
            this.Salt = null;
            this.IssueDate = DateTime.MinValue;
            this.ExpiryDate = DateTime.MaxValue;
            this.Token = null;
            this.Owner2 = string.Empty;
            this.Source = CheckFlags.None;
            this.Status2 = ConnectionState.Idle;
            // Defaults are resource unlimited
            this.MaxRunsValue = System.Int16.MaxValue;
            this.MaxAgeValue = System.Int16.MaxValue;
            this.MaxLaunchesValue = System.Int16.MaxValue;
            this.MaxRecordsValue = System.Int16.MaxValue;
            this.MaxDevicesValue = System.Int16.MaxValue;
            this.MaxSessionsValue = System.Int16.MaxValue;
            this.DurationValue = System.Int16.MaxValue;
            // With Copies at 1, the Copies bit is not set in Flags below, which matches what the
            // Copies setter would produce for 1.
            this.CopiesValue = 1;
            // Only these three bits start on. Every limit bit is off because every limit starts at
            // its "no limit" value.
            this.Flags = LicenseFlags.Enabled | LicenseFlags.Hashed | LicenseFlags.Standard;
            this.Notes = string.Empty;
        }

        private static byte[] KeyBytes = new byte[] { 0, 0, 0, 0, 0, 0, 0, 0 };
        /// <summary>
        /// Reads return the stored key directly without validating. Writes invalidate everything
        /// derived from the previous key.
        /// </summary>
        public string LicensedTo {
            get {
                return this.LicenseKey;
            }
            set {
                // IsKeyRejected runs before any field changes, so a rejected key leaves the old
                // key and cached state untouched.
                if (this.IsKeyRejected(value))
                    throw new Exception(StringTable.ReadString(7063));
                this.LicenseKey = value;
                // Clearing the caches and setting Status2 back to Idle makes the next LoadLicense
                // call run Validate again against the new key.
                this.cachedKey = null;
                this.Source = CheckFlags.None;
                this.Status2 = ConnectionState.Idle;
                this.cachedProvider = null;
                this.cache = null;
                this.DeleteTimer();
            }
        }
        /// <summary>
        /// Same reset as the LicensedTo setter but keeps the current key. Use it to force
        /// revalidation of an unchanged license.
        /// </summary>
        public void ResetLicense() {
            this.cachedKey = null;
            this.Source = CheckFlags.None;
            this.Status2 = ConnectionState.Idle;
            this.cachedProvider = null;
            this.cache = null;
            this.DeleteTimer();
        }
        public string Comments {
            get {
                return this.Notes;
            }
            set {
                this.Notes = value;
            }
        }
        public bool TryLoad() {
            return this.LoadLicense();
        }

        /// <summary>
        /// Validate runs only while Status2 is Idle. After that, calls return the cached result
        /// until a reset. The return value is true only for Closed, so Invalid and Active both read
        /// as false.
        /// </summary>
        internal bool LoadLicense() {
            if (this.Status2 == ConnectionState.Idle) {
                try {
                    this.Status2 = this.Validate() ? ConnectionState.Closed : ConnectionState.Invalid;
                } catch (Exception ex) {
                    this.Status2 = ConnectionState.Active;
                    // The exception is kept in Errors under CheckFlags.Validation rather than
                    // rethrown, so property getters that call LoadLicense do not throw on
                    // validation failure.
                    this.Errors[CheckFlags.Validation] = ex;
                }
            }
            return this.Status2 == ConnectionState.Closed;
        }
        /// <summary>
        /// Reads validate first, then return the stored value even when validation failed.
        /// </summary>
        public short Copies {
            get {
                this.LoadLicense();
                return this.CopiesValue;
            }
            set {
                // Writing is allowed only while IsFrozen is true. Otherwise this throws
                // InvalidOperationException, and the same guard appears on every limit and flag
                // setter.
                if (!this.IsFrozen)
                    throw new InvalidOperationException(StringTable.ReadString(7251));
                this.CopiesValue = value;
                // Any count other than 1 turns the Copies bit on. Setting exactly 1 turns it off
                // again.
                if (this.CopiesValue != 1) {
                    this.Flags = this.Flags | LicenseFlags.Copies;
                    return;
                }
                this.Flags = this.Flags & ~LicenseFlags.Copies;
            }
        }
        public bool HasCopies {
            get {
                bool flag = this.LoadLicense();
                return (this.Flags & LicenseFlags.Copies) != 0;
            }
        }
        public short MaxDevices {
            get {
                bool flag = this.LoadLicense();
                return this.MaxDevicesValue;
            }
            set {
                if (!this.IsFrozen)
                    throw new InvalidOperationException(StringTable.ReadString(7251));
                this.MaxDevicesValue = value;
                // A value below Int16.MaxValue counts as a real limit, so 100 sets the MaxDevices
                // bit and 32767 clears it.
                if (this.MaxDevicesValue < System.Int16.MaxValue) {
                    this.Flags = this.Flags | LicenseFlags.MaxDevices;
                    return;
                }
                this.Flags = this.Flags & ~LicenseFlags.MaxDevices;
            }
        }
        public bool HasMaxDevices {
            get {
                bool flag = this.LoadLicense();
                return (this.Flags & LicenseFlags.MaxDevices) != 0;
            }
        }
        public short MaxSessions {
            get {
                bool flag = this.LoadLicense();
                return this.MaxSessionsValue;
            }
            set {
                if (!this.IsFrozen)
                    throw new InvalidOperationException(StringTable.ReadString(7251));
                this.MaxSessionsValue = value;
                // Written with the test inverted compared with the other setters: 32767 clears the
                // MaxSessions bit and anything smaller sets it. The outcome matches MaxDevices.
                if (this.MaxSessionsValue >= System.Int16.MaxValue) {
                    this.Flags = this.Flags & ~LicenseFlags.MaxSessions;
                    return;
                }
                this.Flags = this.Flags | LicenseFlags.MaxSessions;
            }
        }
        public bool HasMaxSessions {
            get {
                bool flag = this.LoadLicense();
                return (this.Flags & LicenseFlags.MaxSessions) != 0;
            }
        }
        public short Duration {
            get {
                bool flag = this.LoadLicense();
                return this.DurationValue;
            }
            set {
                if (!this.IsFrozen)
                    throw new InvalidOperationException(StringTable.ReadString(7251));
                this.DurationValue = value;
                if (this.DurationValue < System.Int16.MaxValue) {
                    this.Flags = this.Flags | LicenseFlags.Duration;
                    return;
                }
                this.Flags = this.Flags & ~LicenseFlags.Duration;
            }
        }
        /// <summary>
        /// Usage comes from Limits only when the UsageTracking bit is on. Otherwise reads return 0
        /// and writes are silently ignored.
        /// </summary>
        public short UsedDays {
            get {
                bool flag = this.LoadLicense();
                if ((this.Flags & LicenseFlags.UsageTracking) != 0) {
                    // Limits.Days is an int, and the cast keeps only its low 16 bits.
                    return (short)this.Limits.Days;
                }
                return 0;
            }
            set {
                bool flag = this.LoadLicense();
                if ((this.Flags & LicenseFlags.UsageTracking) != 0) {
                    this.Limits.Days = (int)value;
                }
            }
        }
        public short RemainingDays {
            get {
                // The subtraction is done in int and then cast. For example, Duration 30 minus
                // UsedDays 45 gives -15, which is clamped to 0. With no limit, 32767 minus 0 gives
                // 32767.
                short v = (short)(this.Duration - this.UsedDays);
                if (v < 0)
                    v = 0;
                return v;
            }
        }
        public bool HasDuration {
            get {
                bool flag = this.LoadLicense();
                return (this.Flags & LicenseFlags.Duration) != 0;
            }
        }
        public short MaxRuns {
            get {
                bool flag = this.LoadLicense();
                return this.MaxRunsValue;
            }
            set {
                if (!this.IsFrozen)
                    throw new InvalidOperationException(StringTable.ReadString(7251));
                this.MaxRunsValue = value;
                // Unlike MaxDevices and Duration, this tests for inequality, so negative values
                // also set the MaxRuns bit.
                if (this.MaxRunsValue != System.Int16.MaxValue) {
                    this.Flags = this.Flags | LicenseFlags.MaxRuns;
                    return;
                }
                this.Flags = this.Flags & ~LicenseFlags.MaxRuns;
            }
        }
        public bool HasMaxRuns {
            get {
                bool flag = this.LoadLicense();
                return (this.Flags & LicenseFlags.MaxRuns) != 0;
            }
        }
        public short MaxAge {
            get {
                bool flag = this.LoadLicense();
                return this.MaxAgeValue;
            }
            set {
                if (!this.IsFrozen)
                    throw new InvalidOperationException(StringTable.ReadString(7251));
                this.MaxAgeValue = value;
                if (this.MaxAgeValue != System.Int16.MaxValue) {
                    this.Flags = this.Flags | LicenseFlags.MaxAge;
                    return;
                }
                this.Flags = this.Flags & ~LicenseFlags.MaxAge;
            }
        }
        /// <summary>
        /// Follows the same UsageTracking rule as UsedDays, reading and writing Limits.Age.
        /// </summary>
        public short UsedAge {
            get {
                bool flag = this.LoadLicense();
                if ((this.Flags & LicenseFlags.UsageTracking) != 0) {
                    return (short)this.Limits.Age;
                }
                return 0;
            }
            set {
                bool flag = this.LoadLicense();
                if ((this.Flags & LicenseFlags.UsageTracking) != 0) {
                    this.Limits.Age = (int)value;
                }
            }
        }
        public short RemainingAge {
            get {
                // For example, MaxAge 10 and UsedAge 4 give 6. If UsedAge exceeds MaxAge, the
                // result is 0.
                short v = (short)(this.MaxAge - this.UsedAge);
                if (v < 0)
                    v = 0;
                return v;
            }
        }
        public bool HasMaxAge {
            get {
                bool flag = this.LoadLicense();
                return (this.Flags & LicenseFlags.MaxAge) != 0;
            }
        }
        public short MaxLaunches {
            get {
                bool flag = this.LoadLicense();
                return this.MaxLaunchesValue;
            }
            set {
                if (!this.IsFrozen)
                    throw new InvalidOperationException(StringTable.ReadString(7251));
                this.MaxLaunchesValue = value;
                if (this.MaxLaunchesValue != System.Int16.MaxValue) {
                    this.Flags = this.Flags | LicenseFlags.MaxLaunches;
                    return;
                }
                this.Flags = this.Flags & ~LicenseFlags.MaxLaunches;
            }
        }
        /// <summary>
        /// Follows the same UsageTracking rule as UsedDays, reading and writing Limits.Launches.
        /// </summary>
        public short UsedLaunches {
            get {
                bool flag = this.LoadLicense();
                if ((this.Flags & LicenseFlags.UsageTracking) != 0) {
                    return (short)this.Limits.Launches;
                }
                return 0;
            }
            set {
                bool flag = this.LoadLicense();
                if ((this.Flags & LicenseFlags.UsageTracking) != 0) {
                    this.Limits.Launches = (int)value;
                }
            }
        }
        public short RemainingLaunches {
            get {
                // Reading MaxLaunches and UsedLaunches each calls LoadLicense, but only the first
                // call can run Validate.
                short v = (short)(this.MaxLaunches - this.UsedLaunches);
                if (v < 0)
                    v = 0;
                return v;
            }
        }
        public bool HasMaxLaunches {
            get {
                bool flag = this.LoadLicense();
                return (this.Flags & LicenseFlags.MaxLaunches) != 0;
            }
        }
        public short MaxRecords {
            get {
                bool flag = this.LoadLicense();
                return this.MaxRecordsValue;
            }
            set {
                if (!this.IsFrozen)
                    throw new InvalidOperationException(StringTable.ReadString(7251));
                this.MaxRecordsValue = value;
                if (this.MaxRecordsValue != System.Int16.MaxValue) {
                    this.Flags = this.Flags | LicenseFlags.MaxRecords;
                    return;
                }
                this.Flags = this.Flags & ~LicenseFlags.MaxRecords;
            }
        }
        /// <summary>
        /// Follows the same UsageTracking rule as UsedDays, reading and writing Limits.Records.
        /// </summary>
        public short UsedRecords {
            get {
                bool flag = this.LoadLicense();
                if ((this.Flags & LicenseFlags.UsageTracking) != 0) {
                    return (short)this.Limits.Records;
                }
                return 0;
            }
            set {
                bool flag = this.LoadLicense();
                if ((this.Flags & LicenseFlags.UsageTracking) != 0) {
                    this.Limits.Records = (int)value;
                }
            }
        }
        public short RemainingRecords {
            get {
                // Clamped the same way as RemainingDays, so the result ranges from 0 to 32767.
                short v = (short)(this.MaxRecords - this.UsedRecords);
                if (v < 0)
                    v = 0;
                return v;
            }
        }
        public bool HasMaxRecords {
            get {
                bool flag = this.LoadLicense();
                return (this.Flags & LicenseFlags.MaxRecords) != 0;
            }
        }
        /// <summary>
        /// Toggles the Enabled bit directly instead of deriving it from a stored value. It is on by
        /// default from the constructor.
        /// </summary>
        public bool IsEnabled {
            get {
                bool flag = this.LoadLicense();
                return (this.Flags & LicenseFlags.Enabled) != 0;
            }
            set {
                if (!this.IsFrozen)
                    throw new InvalidOperationException(StringTable.ReadString(7251));
                if (value) {
                    this.Flags = this.Flags | LicenseFlags.Enabled;
                    return;
                }
                this.Flags = this.Flags & ~LicenseFlags.Enabled;
            }
        }
        /// <summary>
        /// Toggles the Hashed bit under the same IsFrozen guard. It is on by default from the
        /// constructor.
        /// </summary>
        public bool IsHashed {
            get {
                bool flag = this.LoadLicense();
                return (this.Flags & LicenseFlags.Hashed) != 0;
            }
            set {
                if (!this.IsFrozen)
                    throw new InvalidOperationException(StringTable.ReadString(7251));
                if (value) {
                    this.Flags = this.Flags | LicenseFlags.Hashed;
                    return;
                }
                this.Flags = this.Flags & ~LicenseFlags.Hashed;
            }
        }
        internal byte[] HashKey = null;
        /// <summary>
        /// Starts false, so every guarded setter throws until this is set to true.
        /// </summary>
        internal bool IsFrozen = false;
        private bool isAvailable = true;
        /// <summary>
        /// Exceptions are stored here keyed by CheckFlags value. LoadLicense writes to the
        /// Validation key, and a later failure under the same key replaces the earlier entry.
        /// </summary>
        internal Hashtable Errors = new Hashtable();
        /// <summary>
        /// Cleared together with cache and cachedKey whenever the key changes or ResetLicense runs.
        /// </summary>
        private LicenseProvider cachedProvider;
        private Cache cache;
        private byte[] cachedPayload;
        internal string AssemblyLocation;
        internal AssemblyName LicensedAssemblyName;
        internal System.Reflection.Assembly LicensedAssembly;
        internal string cachedKey;
        internal string CachedNotes;
        private ValueChangedHandler reader;
        private ManualResetEvent releaseSignal;
        private Thread worker;
    }
}
