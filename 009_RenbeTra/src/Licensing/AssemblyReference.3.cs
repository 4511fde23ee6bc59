/*
 * Runs the license checks for one licensed component and reports every failure as a bit in a
 * CheckFlags value. Evaluate loads the license, then runs each check whose LicenseFlags bit is set
 * and ORs a failure bit into Source for each one that fails, so one call can report several
 * failures. The caller and location checks share the assembly that CaptureCallerAssembly finds
 * once and keeps in LicensedAssembly. Evaluate also starts the session and duration timers. Their
 * callbacks, OnElapsed and OnTick, later add Elapsed or Expired to Source and raise the Elapsed or
 * Expired event.
 */
using System;
using System.Runtime.CompilerServices; 
using System.Reflection; 
using System.Security.Permissions; 
using System.Text.RegularExpressions; 
using System.Diagnostics;
using System.Threading;
using System.Windows.Forms;
using System.ComponentModel;

namespace Licensing {
    internal partial class AssemblyReference {        
        /// <summary>
        /// Builds the result from scratch on each call. Errors and Source are reset, and failing
        /// checks add bits rather than stopping early. If the license fails to load, only
        /// LoadFailed is returned and no other check runs. Any exception that escapes a check
        /// replaces all collected bits with UnexpectedError, and in that case Cache.Save is
        /// skipped.
        /// </summary>
        internal CheckFlags Evaluate() {
            try
            {
                Errors.Clear();
                Source = CheckFlags.None;

                if (!LoadLicense())
                {
                    Source |= CheckFlags.LoadFailed;
                    return Source;
                }


                // The refresh thread starts only if activation left no ActivationFailed bit,
                // CanRefresh and RefreshRequired both hold, and LoadCount is above zero.
                // releaseSignal is created before the thread so that RefreshLoop has it from its
                // first run.
                if ((Flags & LicenseFlags.Activate) != 0)
                {
                    ActivateLicense();

                    if ((Source & CheckFlags.ActivationFailed) == 0)
                    {

                        if (CanRefresh())
                        {

                            if (RefreshRequired)
                            {

                                if (LoadCount > 0)
                                {

                                    releaseSignal = new ManualResetEvent(false);

                                    worker = new Thread(RefreshLoop);
                                    worker.Start();
                                }
                            }
                        }
                    }
                }

                if (IsRevoked())
                {
                    Source |= CheckFlags.Revoked;
                }

                if ((Flags & LicenseFlags.ClearOffline) != 0)
                {
                    ClearOfflineFlag();
                }

                if ((Flags & LicenseFlags.MachineCheck) != 0)
                {
                    if (!CheckMachine())
                    {
                        Source |= CheckFlags.MachineMismatch;
                    }
                }

                if ((Flags & LicenseFlags.ExpiryDate) != 0)
                {
                    if (System.DateTime.Now > ExpiryDate)
                    {
                        Source |= CheckFlags.DateExpired;
                    }

                }

                // At design time the DesignTime bit must be present. In any other mode the Runtime
                // bit must be present. For example, Flags of UsageMode plus Runtime fails in a
                // designer but passes at run time.
                if ((Flags & LicenseFlags.UsageMode) != 0)
                {
                    if (LicenseManager.UsageMode == LicenseUsageMode.Designtime)
                    {
                        if ((Flags & LicenseFlags.DesignTime) == 0)
                        {
                            Source |= CheckFlags.UsageModeNotAllowed;
                        }
                    }
                    if (LicenseManager.UsageMode != LicenseUsageMode.Designtime)
                    {
                        if ((Flags & LicenseFlags.Runtime) == 0)
                        {
                            Source |= CheckFlags.UsageModeNotAllowed;
                        }
                    }
                }

                // Limits.Save runs before the comparisons. Each limit uses a strict greater-than,
                // so reaching the maximum passes: with MaxLaunchesValue 10, Launches of 10 passes
                // and 11 sets LaunchesExceeded.
                if ((Flags & LicenseFlags.Limits) != 0)
                {
                    if (Limits.IsInvalid)
                    {
                        Source |= CheckFlags.LimitsInvalid;
                    } else
                    {
                        Limits.Save();
                        if ((Flags & LicenseFlags.MaxAge) != 0)
                        {
                            if (Limits.Age > MaxAgeValue)
                            {
                                Source |= CheckFlags.AgeExceeded;
                            }
                        }

                        if ((Flags & LicenseFlags.MaxLaunches) != 0)
                        {
                            if (Limits.Launches > MaxLaunchesValue)
                            {
                                Source |= CheckFlags.LaunchesExceeded;
                            }
                        }

                        if ((Flags & LicenseFlags.MaxRecords) != 0)
                        {
                            if (Limits.Records > MaxRecordsValue)
                            {
                                Source |= CheckFlags.RecordsExceeded;
                            }
                        }
                    }
                }

                // Makes a SemaphoreWaitHandle keyed by LicenseKey, with MaxDevicesValue as both
                // counts, and tries to take one slot with a zero timeout. If that fails, or
                // anything throws, the journal is released and DevicesExceeded is set. A slot that
                // is taken stays held in journal.
                if ((Flags & LicenseFlags.MaxDevices) != 0)
                {
                    try
                    {
                        journal = new SemaphoreWaitHandle((int)MaxDevicesValue, (int)MaxDevicesValue, LicenseKey);
                        if (!journal.WaitOne(0, true))
                        {
                            ReleaseJournal(false);
                            Source |= CheckFlags.DevicesExceeded;
                        }
                    }
                    catch (Exception ex)
                    {
                        ReleaseJournal(false);
                        Errors[CheckFlags.DevicesExceeded] = ex;
                        Source |= CheckFlags.DevicesExceeded;
                    }
                }

                // MaxSessionsValue is in minutes and becomes milliseconds, so 30 gives 1,800,000.
                // The period is 0, and when the timer fires OnElapsed sets Elapsed.
                if ((Flags & LicenseFlags.MaxSessions) != 0)
                {
                    try
                    {
                        changedCallback = new NativeTimer((uint)(MaxSessionsValue * 1000 * 60), 0, OnElapsed);
                    } catch (Exception ex)
                    {
                        DisposeTimer();
                        Errors[CheckFlags.Elapsed] = ex;
                        Source |= CheckFlags.Elapsed;
                    }
                }

                // Remaining minutes decide the timer. With DurationValue 60 and MinutesUsed 40,
                // remaining is 20, so the timer fires every 5 minutes. With MinutesUsed 57,
                // remaining is 3, so it gets one 3-minute due time and period 0. With MinutesUsed
                // 60 or more, Expired is set at once.
                if ((Flags & LicenseFlags.Duration) != 0)
                {
                    try
                    {
                        int remaining = DurationValue - Limits.MinutesUsed;
                        if (remaining <= 0)
                        {
                            Source |= CheckFlags.Expired;
                        }
                        else
                        {
                            int dueMinutes = 5;
                            int periodMinutes = 5;
                            if (remaining <= 5)
                            {
                                dueMinutes = remaining;
                                periodMinutes = 0;
                            }

                            connection = new NativeTimer((uint)(dueMinutes * 1000 * 60), (uint)(periodMinutes * 1000 * 60),
                                OnTick);
                        }
                    } catch (Exception ex)
                    {
                        ReleaseConnection();
                        Errors[CheckFlags.Expired] = ex;
                        Source |= CheckFlags.Expired;
                    }
                }

                 if ((Flags & LicenseFlags.CallerCheck) != 0)
                 {
                     if (!IsTrustedCaller())
                     {
                         Source |= CheckFlags.UntrustedCaller;
                     }
                 }
                    

                if ((Flags & LicenseFlags.LocationCheck) != 0)
                {
                    if (!CheckAssemblyLocation())
                    {
                        Source |= CheckFlags.InvalidAssemblyLocation;
                    }
                }

                if ((Flags & LicenseFlags.SelfCheck) != 0)
                {
                   if (!IsOwnAssemblyTrusted())
                    {
                        Source |= CheckFlags.Tampered;
                    }
                }

                if ((Flags & LicenseFlags.DebuggerCheck) != 0)
                {
                   if (NativeMethods.IsDebuggerDetected())
                    {
                        Source |= CheckFlags.DebuggerDetected;
                    }
                }

                if ((Flags & LicenseFlags.HostCheck) != 0)
                {
                    if (!SpinAndCheck())
                    {
                        Source |= CheckFlags.HostMismatch;
                    }
                }

                // Flags the clock only when the current time is more than four hours before
                // IssueDate. With an issue time of 12:00, a clock at 07:59 is flagged and 08:01
                // passes.
                if ((Flags & LicenseFlags.ClockCheck) != 0)
                {
                    if (IssueDate.AddHours(-4).ToFileTime() > DateTime.Now.ToFileTime())
                    {
                        Source |= CheckFlags.ClockTampered;
                    }
                }

                if ((Flags & LicenseFlags.CustomCheck) != 0)
                {
                    if (!CustomCheck())
                    {
                        Source |= CheckFlags.CustomCheckFailed;
                    }
                }

                // Reached only when no exception escaped the checks above.
                Cache.Save();
            } catch (Exception ex) { Errors[CheckFlags.UnexpectedError] =
                ex; Source = CheckFlags.UnexpectedError; }
            return Source;
        }
        /// <summary>
        /// Wraps MatchesHostPattern and turns any exception it lets through into false, so
        /// HostCheck can only add HostMismatch and never reach the outer UnexpectedError catch.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private bool SpinAndCheck() {
            try
            {
                return MatchesHostPattern();
            }
            catch { }
            return false;
        }

        /// <summary>
        /// Loads an assembly by partial name and reads a public static property from one of its
        /// types. It then reads two public instance properties in a chain and turns the last value
        /// into a string. That string is tested against each '#'-separated wildcard pattern in
        /// CachedNotes, with a fixed suffix added to each pattern. Any single match returns true.
        /// An empty CachedNotes still yields one empty pattern to test. Exceptions are logged under
        /// HostMismatch and the result is false.
        /// </summary>
        private bool MatchesHostPattern() {
            try {
                Assembly assembly = Assembly.LoadWithPartialName(StringTable.ReadString(7441));
                System.Type type = assembly.GetType(StringTable.ReadString(7462));

                System.Reflection.PropertyInfo property = type.GetProperty(StringTable.ReadString(7507), BindingFlags.Public | BindingFlags.Static);
                object first = property.GetValue(null, null);

                property = first.GetType().GetProperty(StringTable.ReadString(7522), BindingFlags.Public | BindingFlags.Instance);
                object second = property.GetValue(first, null);

                property = second.GetType().GetProperty(StringTable.ReadString(7537), BindingFlags.Public | BindingFlags.Instance);
                object third = property.GetValue(second, null);

                string value = third.ToString();
                string[] patterns  = CachedNotes.Split('#');

                foreach (string pattern in patterns) {
                    string regexText = CodecUtilities.WildcardToRegex(pattern + StringTable.ReadString(7544));
                    System.Text.RegularExpressions.Regex regex = new System.Text.RegularExpressions.Regex(regexText);
                    if (regex.IsMatch(value)) { return true; }
                }
            } catch (Exception ex)
            {
                Errors[CheckFlags.HostMismatch] = ex;
                return false;
            }
            return false;
        }

        /// <summary>
        /// Upper-cases the name first, so the ten suffixes from StringTable are compared against
        /// the upper-case form. A name matching any one of them returns true.
        /// </summary>
        private bool EndsWithKnownSuffix(string assemblyName) {            
            assemblyName = assemblyName.ToUpper();

            string[] suffixes = new string[] {
                StringTable.ReadString(7547),
                StringTable.ReadString(7580),
                StringTable.ReadString(7613),
                        StringTable.ReadString(7646),
                        StringTable.ReadString(7679),
                        StringTable.ReadString(7712),
                        StringTable.ReadString(7745),
                        StringTable.ReadString(7778),
                        StringTable.ReadString(7811),
                        StringTable.ReadString(7844) };
            foreach (string suffix in suffixes) { if (assemblyName.EndsWith(suffix)) { return true; } }
            return false;
        }

        /// <summary>
        /// Walks the stack from the innermost frame outward. It skips frames with no method or
        /// declaring type, and frames whose assembly full name ends in a listed suffix. The first
        /// assembly left is stored in LicensedAssembly. Once set it is never searched again, and if
        /// the walk throws it stays null, so later calls try the walk again.
        /// </summary>
        private void CaptureCallerAssembly() {
            try {
                if (LicensedAssembly != null) {
                    return;
                }

                StackTrace trace = new StackTrace(false);
                for (int i = 0; i < trace.FrameCount; i++) {
                    StackFrame frame = trace.GetFrame(i);
                    MethodBase method = frame.GetMethod();
                    if (method == null) {
                        continue;
                    }

                    System.Type declaringType = method.DeclaringType;
                    if (declaringType == null) {
                        continue;
                    }

                    Assembly assembly = declaringType.Assembly;
                    if  (EndsWithKnownSuffix(assembly.GetName().FullName)) {
                        continue;
                    }

                    LicensedAssembly = assembly;
                    return;
                }
            }
            catch {
            }
        }
        /// <summary>
        /// Returns false unless LicensedAssemblyName is configured and a caller assembly was found.
        /// Only then does the name comparison decide the result.
        /// </summary>
        internal virtual bool IsTrustedCaller() {
            try {
                this.CaptureCallerAssembly();
                if (LicensedAssemblyName == null) {
                    return false;
                }
                if (LicensedAssembly == null) {
                    return false;
                }
                AssemblyName callerName = LicensedAssembly.GetName();
                return MatchesAssemblyName(callerName);
            } catch (Exception ex) {
                Errors[CheckFlags.UntrustedCaller] = ex;
            }
            return false;
        }

        /// <summary>
        /// Each HookOptions bit in ValidationState turns on one comparison with
        /// LicensedAssemblyName: name, major, minor, build, revision, or the first 8 bytes of the
        /// public key token. With no bits set it returns true. With Option1 and Option2, versions
        /// 2.1 and 2.5 of a same-named assembly match.
        /// </summary>
        internal bool MatchesAssemblyName(AssemblyName name) {
            if ((ValidationState
                & HookOptions.Option1) != 0) {
                if (name.Name != LicensedAssemblyName.Name)
                    return false;
            }
            if ((ValidationState
                & HookOptions.Option2) != 0) {
                if (name.Version.Major != LicensedAssemblyName.Version.Major)
                    return false;
            }
            if ((ValidationState
                & HookOptions.Option4) != 0) {
                if (name.Version.Minor != LicensedAssemblyName.Version.Minor)
                    return false;
            }
            if ((ValidationState
                & HookOptions.Option8) != 0) {
                if (name.Version.Build != LicensedAssemblyName.Version.Build)
                    return false;
            }
            if ((ValidationState
                & HookOptions.Option16) != 0) {
                if (name.Version.Revision != LicensedAssemblyName.Version.Revision)
                    return false;
            }
            if ((ValidationState & 
                HookOptions.Option64) != 0) {

                if (!CodecUtilities.RangesEqual(name.GetPublicKeyToken(), 0, LicensedAssemblyName.GetPublicKeyToken(), 0, 8))
                    return false;
            }
            return true;
        }

        /// <summary>
        /// The caller assembly must have a non-empty public key before its file location is
        /// checked.
        /// </summary>
        internal virtual bool CheckAssemblyLocation() {
            try {
                this.CaptureCallerAssembly();
                if (LicensedAssembly == null) {
                    return false;
                }
                byte[] publicKey = LicensedAssembly.GetName().GetPublicKey();
                if (CodecUtilities.IsNullOrEmpty(publicKey)) {
                    return false;
                }
                string location = LicensedAssembly.Location;
                return CheckLocationPattern(location);
            } catch (Exception ex) {
                Errors[CheckFlags.InvalidAssemblyLocation] = ex;
            }
            return false;
        }

        /// <summary>
        /// A true result from CheckFile counts only when found is set, so a file that CheckFile did
        /// not find is treated as failing.
        /// </summary>
        internal bool CheckLocationPattern(string path) {
            bool found = false;
            bool result = AssemblyFileChecker.CheckFile(path, true, ref found);
            if (found) {
                return result;
            }
            return false;
        }

        /// <summary>
        /// Returns true at once when this assembly's name differs from the StringTable entry.
        /// Otherwise its public key token must be non-empty and equal ExpectedPublicKeyToken over
        /// that token's full length, and its file location must pass CheckLocationPattern.
        /// </summary>
        internal virtual bool IsOwnAssemblyTrusted() {
            try {
                Assembly assembly = typeof(AssemblyReference).Assembly;
                AssemblyName name = assembly.GetName();

                if (name.Name != StringTable.ReadString(7877)) {
                    return true;
                }

                byte[] token = name.GetPublicKeyToken();
                if (CodecUtilities.IsNullOrEmpty(token)) {
                    return false;
                }
                if (!CodecUtilities.RangesEqual(token, 0, ExpectedPublicKeyToken, 0, ExpectedPublicKeyToken.Length)) {
                    return false;
                }
                string location = assembly.Location;
                return CheckLocationPattern(location);
            } catch (Exception ex) {
                Errors[CheckFlags.Tampered] = ex;
            }
            return false;
        }
        
        /// <summary>
        /// Deletes the session timer before setting Elapsed and raising the event, so handlers run
        /// with changedCallback already cleared.
        /// </summary>
        internal void OnElapsed(object sender, System.EventArgs e) {
            DisposeTimer();
            Source |= CheckFlags.Elapsed;

            if (this.licenseChangedHandler != null)
            {
                this.licenseChangedHandler(this, System.EventArgs.Empty);
            }
        }

        /// <summary>
        /// Each tick counts as 5 minutes, even the last, shorter due time. With DurationValue 60
        /// and 57 minutes used, the 3-minute tick brings MinutesUsed to 62. That meets 60, so the
        /// timer is released, Expired is set, and Expired is raised.
        /// </summary>
        internal void OnTick(object sender, System.EventArgs e) {
            Limits.MinutesUsed += 5;

            if (Limits.MinutesUsed >= DurationValue) {
                ReleaseConnection();
                Source |= CheckFlags.Expired;

                if (this.validationHandler != null) {
                    this.validationHandler(this, System.EventArgs.Empty);
                }
            }
        }

        /// <summary>
        /// The Synchronized accessors lock on this instance, so concurrent subscribe and
        /// unsubscribe calls cannot lose a handler in the Delegate.Combine or Delegate.Remove swap.
        /// </summary>
        public event System.EventHandler Elapsed {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add {
                licenseChangedHandler = (System.EventHandler) Delegate.Combine(licenseChangedHandler, value);
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove {
                licenseChangedHandler = (System.EventHandler) Delegate.Remove(licenseChangedHandler, value);
            }
        }
        /// <summary>
        /// Can be called more than once. The field is nulled after deletion, and any exception from
        /// DeleteTimer is swallowed, which leaves changedCallback set.
        /// </summary>
        private void DisposeTimer() {
            try {
                if (changedCallback != null) {
                    changedCallback.DeleteTimer();
                    changedCallback = null;
                }
            }
            catch { }
        }
        /// <summary>
        /// Raised from OnTick once the used minutes reach DurationValue. It uses the same instance
        /// lock as the Elapsed accessors.
        /// </summary>
        public event System.EventHandler Expired {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add {
                validationHandler = (System.EventHandler) Delegate.Combine(validationHandler, value);
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove {
                validationHandler = (System.EventHandler) Delegate.Remove(validationHandler, value);
            }
        }
    }
}
