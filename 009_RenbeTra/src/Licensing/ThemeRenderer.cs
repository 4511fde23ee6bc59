/*
 * Wraps the uxtheme API so that controls can query and draw themed visuals, and returns fallback
 * values when theming is unavailable. Each ThemeRenderer value packs three things into one int: a
 * part name index, a state name index and a part state. The two name indexes point into static
 * name lists. Each drawing or query method checks IsThemeSupported, which runs EnsureInitialized,
 * then opens a ThemeHandle from the packed value, makes one uxtheme call and disposes the handle.
 * Handles for plain part names are cached in a static array, while values that carry a state name
 * go through a separate host window whose theme is switched with SetWindowTheme. A hidden watcher
 * window calls ResetState when it sees the theme-change message, so the next call runs detection
 * again.
 */
namespace Licensing {
    ///<summary>Provides support for drawing with Windows XP themes</summary>
    internal struct ThemeRenderer  {
        /// <summary>
        /// Bits 0–7 of packedValue hold the part state, which every uxtheme call receives as its
        /// partId argument; PartState reads and writes these bits with the literal 255 rather than
        /// this constant.
        /// </summary>
        private const int PartStateMask = 255;
        /// <summary>
        /// The part name index occupies bits 8–23 and is stored as list position plus one, so a
        /// field value of zero means that no part name is set.
        /// </summary>
        private const int PartNameShift = 8;
        private const int PartNameMask = 65535;
        /// <summary>
        /// The state name index sits in bits 24–31 with the same plus-one encoding; ThemeHandle
        /// treats any nonzero value here as having a state name and takes the uncached path.
        /// </summary>
        private const int StateNameShift = 24;
        private const int StateNameMask = 255;
        /// <summary>
        /// SetName runs BinarySearch over only this many leading entries of each list, so those
        /// entries must stay in the default comparer's order; entries after them are found by a
        /// linear IndexOf.
        /// </summary>
        private const int PartNameSortedCount = 25;
        private const int StateNameSortedCount = 15;
        /// <summary>
        /// Set only after detection has run inside a message loop; ResetState clears it so that the
        /// next IsThemeSupported or IsAppThemed call runs detection again.
        /// </summary>
        private static bool initialized;
        /// <summary>
        /// True when comctl32 reported a major version above 0 and OSFeature reports themes.
        /// IsThemeSupported returns this value, and if no message loop is running it still returns
        /// whatever an earlier detection left here.
        /// </summary>
        private static bool themesPresent;
        /// <summary>
        /// Queried only when comctl32 reports major version 6 or later; otherwise it keeps its
        /// previous value, which starts as false.
        /// </summary>
        private static bool themeActive;
        /// <summary>
        /// Null until the first detection and again after ResetState; set to 0.0 when comctl32 or
        /// its version entry point could not be loaded.
        /// </summary>
        private static System.Version comCtlVersion;
        /// <summary>
        /// Hidden window whose handle opens the per-part handles kept in themeCache. It is separate
        /// from themeWindow, so SetWindowTheme calls on themeWindow never affect the window behind
        /// the cached handles.
        /// </summary>
        private static System.Windows.Forms.Control cachedThemeWindow;
        /// <summary>
        /// SetWindowTheme targets this window for state names, and the uncached handles are opened
        /// from it.
        /// </summary>
        private static System.Windows.Forms.Control themeWindow;
        /// <summary>
        /// Created on the first EnsureInitialized call, even if no message loop is running at that
        /// point.
        /// </summary>
        private static System.Windows.Forms.Control themeChangeWatcher;
        /// <summary>
        /// Example: a part name at list position 2 (stored as 3), a state name at position 1
        /// (stored as 2) and part state 5 give (2&lt;&lt;24)|(3&lt;&lt;8)|5 = 33555205.
        /// </summary>
        private int packedValue;
        /// <summary>
        /// Shared by all instances. SetName appends names it does not find, and entries are never
        /// removed, so an index stored in a packed value keeps its meaning for the lifetime of the
        /// process.
        /// </summary>
        private static System.Collections.ArrayList partNames;
        private static System.Collections.ArrayList stateNames;
        /// <summary>
        /// Has one slot per part name present when the static constructor finished. Names appended
        /// later get indexes beyond its length, so ThemeHandle opens them uncached.
        /// </summary>
        private static ThemeHandle[] themeCache;

        /// <summary>
        /// Stores an already-packed value as is, with no validation, so the caller must follow the
        /// bit layout above; zero means no part name, no state name and part state 0.
        /// </summary>
        public ThemeRenderer(int value) {
            packedValue = value;
        }
    
        /// <summary>
        /// Fills both name lists from StringTable in a fixed order, because a packed value stores a
        /// name's position. Reordering entries changes the meaning of existing packed values and
        /// must keep each sorted prefix in order. The cache is sized only after partNames is
        /// complete.
        /// </summary>
        static ThemeRenderer() {
            partNames = new System.Collections.ArrayList();
            partNames.Add(StringTable.ReadString(4098));
            partNames.Add(StringTable.ReadString(4111));
            partNames.Add(StringTable.ReadString(4122));
            partNames.Add(StringTable.ReadString(4139));
            partNames.Add(StringTable.ReadString(4148));
            partNames.Add(StringTable.ReadString(4171));
            partNames.Add(StringTable.ReadString(4184));
            partNames.Add(StringTable.ReadString(4201));
            partNames.Add(StringTable.ReadString(4210));
            partNames.Add(StringTable.ReadString(4227));
            partNames.Add(StringTable.ReadString(4236));
            partNames.Add(StringTable.ReadString(4253));
            partNames.Add(StringTable.ReadString(4264));
            partNames.Add(StringTable.ReadString(4283));
            partNames.Add(StringTable.ReadString(4292));
            partNames.Add(StringTable.ReadString(4313));
            partNames.Add(StringTable.ReadString(4326));
            partNames.Add(StringTable.ReadString(4333));
            partNames.Add(StringTable.ReadString(4350));
            partNames.Add(StringTable.ReadString(4365));
            partNames.Add(StringTable.ReadString(4380));
            partNames.Add(StringTable.ReadString(4395));
            partNames.Add(StringTable.ReadString(4412));
            partNames.Add(StringTable.ReadString(4433));
            partNames.Add(StringTable.ReadString(4450));
            partNames.Add(StringTable.ReadString(4463));
            
            stateNames = new System.Collections.ArrayList();
            stateNames.Add(StringTable.ReadString(4148));
            stateNames.Add(StringTable.ReadString(4484));
            stateNames.Add(StringTable.ReadString(4503));
            stateNames.Add(StringTable.ReadString(4514));
            stateNames.Add(StringTable.ReadString(4333));
            stateNames.Add(StringTable.ReadString(4533));
            stateNames.Add(StringTable.ReadString(4568));
            stateNames.Add(StringTable.ReadString(4350));
            stateNames.Add(StringTable.ReadString(4593));
            stateNames.Add(StringTable.ReadString(4412));
            stateNames.Add(StringTable.ReadString(4616));
            stateNames.Add(StringTable.ReadString(4647));
            stateNames.Add(StringTable.ReadString(4686));
            stateNames.Add(StringTable.ReadString(4715));
            stateNames.Add(StringTable.ReadString(4752));
            themeCache = new ThemeHandle[partNames.Count];
        }
        
        /// <summary>
        /// Detection runs only while Application.MessageLoop is true, because it creates hidden
        /// controls that need window handles. Outside a loop it returns without setting
        /// initialized, so every later call tries again.
        /// </summary>
        private static void EnsureInitialized() {
            if (!initialized) {
                // FEAT-0: При инициализации класса определяем можно ли использовать тему окон
                if (System.Windows.Forms.Application.MessageLoop) {
                    // Where comctl32 is missing (Mono) there are no themes: drawing falls back to ControlPaint.
                    try { comCtlVersion = GetComCtlVersion(); }
                    catch (System.DllNotFoundException) { comCtlVersion = new System.Version(0, 0); }
                    catch (System.EntryPointNotFoundException) { comCtlVersion = new System.Version(0, 0); }
                    // When comctl32 could not be loaded the version is 0.0, which makes
                    // themesPresent false and turns every gated drawing or query method into a
                    // fallback.
                    themesPresent = comCtlVersion.Major > 0
                        && System.Windows.Forms.OSFeature.Feature.IsPresent(
                            System.Windows.Forms.OSFeature.Themes);
                    // IsThemeActive is called only for comctl32 6 or later, so themeActive stays
                    // unchanged on older versions.
                    if (comCtlVersion.Major >= 6)
                        themeActive = NativeMethods.UxThemeNative.IsThemeActive();
                    // The host windows are created once. After ResetState the existing windows are
                    // reused, because themeWindow is already set.
                    if (themeWindow == null) {
                        cachedThemeWindow = new ThemeHostControl();
                        themeWindow = new ThemeHostControl();
                    }
                    initialized = true;
                }
            }
            // This check sits outside the initialized branch, so the watcher exists after the
            // first call whether or not a message loop was running.
            if (themeChangeWatcher == null)
                themeChangeWatcher = new ThemeChangeWatcher();
        }
        
        /// <summary>
        /// Sets Size to the marshalled size of OsVersionInfo before calling DllGetVersion, which
        /// reads the size field first. It then builds a Version from the major, minor and build
        /// fields in that order.
        /// </summary>
        private static System.Version GetComCtlVersion() {
            NativeMethods.OsVersionInfo versionInfo = new NativeMethods.OsVersionInfo();
            versionInfo.Size
                = System.Runtime.InteropServices.Marshal.SizeOf(typeof(NativeMethods.OsVersionInfo));
            NativeMethods.DllGetVersion(ref versionInfo);
            return new System.Version(versionInfo.MajorVersion,
                versionInfo.MinorVersion,
                versionInfo.BuildNumber);
        }
        
        ///<summary>Определяет, используется ли сейчас визуальный стиль операционной системы библиотекой</summary>
        public static bool IsThemeSupported {
            // Runs detection on first use. Every public drawing or query method on instances
            // checks this property first.
            get {
                EnsureInitialized();
                return themesPresent;
            }
        }
        
        ///<summary>Определяет, есть ли в операционной системе визуальные стили в принципе и включены ли они</summary>
        public static bool IsAppThemed {
            get {
                EnsureInitialized();
                // Returns false when detection has not run (version still null), when comctl32 is
                // older than 6, or when themes were inactive at detection time. Only after all of
                // these checks does it call uxtheme's IsAppThemed, which it does again on each
                // access.
                if (comCtlVersion == null
                    || comCtlVersion.Major < 6)
                    return false;
                if (themeActive)
                    return CheckAppThemed();
                return false;
            }
        }
        
        private static bool CheckAppThemed() {
            return NativeMethods.UxThemeNative.IsAppThemed();
        }
        
        ///<summary>Версия библиотеки comctl32</summary>
        public static System.Version ComCtlVersion {
            get {
                // Does not trigger detection, so it returns null before the first detection inside
                // a message loop and again after ResetState.
                return comCtlVersion;
            }
        }
        
        ///<summary>Сбрасывает сведения о теме окон Windows и кэш дескрипторов темы</summary>
        public static void ResetState() {
            // Clears the initialized flag and the version so that the next IsThemeSupported call
            // runs detection again; themesPresent and themeActive keep their old values until
            // then. A fresh empty cache array replaces the old one, so each cached part is opened
            // again through OpenThemeData on next use.
            initialized = false;
            comCtlVersion = null;
            themeCache = new ThemeHandle[partNames.Count];
        }
        
        ///<summary>Проверяет, используется ли для элемента немодифицированный фон окна/контрола</summary>
        public static bool IsPlainBackground(
            System.Windows.Forms.Control control) {
            // Color.Equals also compares the known-color identity and name, so a BackColor built
            // from the same ARGB as SystemColors.Control does not count as plain here.
            if (control.BackgroundImage == null
                && control.BackColor.Equals(
                    System.Drawing.SystemColors.Control))
                return true;
            return false;
        }
        
        ///<summary>Рисует фон родителя указанного контрола, если он поддерживается системой</summary>
        public static void DrawParentBackground(
            System.Windows.Forms.Control control,
            System.Windows.Forms.PaintEventArgs e) {
            // Does nothing when themes are unsupported. The device context is taken from the
            // Graphics and released in finally, so the Graphics can be used again even if the
            // native call throws.
            if (IsThemeSupported) {
                nint hdc = System.IntPtr.Zero;
                try {
                    hdc = e.Graphics.GetHdc();
                    DrawParentBackground(control, hdc, e.ClipRectangle);
                } finally {
                    e.Graphics.ReleaseHdc(hdc);
                }
            }
        }
        
        ///<summary>Рисует фон родителя указанного контрола на указанном контексте отображения</summary>
        public static void DrawParentBackground(
            System.Windows.Forms.Control control,
            nint hdc,
            System.Drawing.Rectangle clipRect) {
            // Converts the clip rectangle to left/top/right/bottom form and asks uxtheme to paint
            // the parent's background into it. Reading control.Handle forces the control's window
            // to be created if it does not exist yet.
            NativeMethods.NativeRect rect = new NativeMethods.NativeRect(clipRect);
            int result = NativeMethods.UxThemeNative.DrawThemeParentBackground(
                control.Handle,
                hdc,
                ref rect);
        }
        
        private string GetName(
            System.Collections.ArrayList names,
            int shift,
            int mask) {
            // Precedence makes this (packedValue >> shift) & mask, read as a one-based list
            // position; 0 or a value past the end of the list returns null. Example: with
            // 33555205, shift 8 and mask 65535, the index is 3, so the method returns
            // partNames[2].
            int index = packedValue >> shift
                & mask;
            if (index > 0
                && index <= names.Count)
                return names[index - 1] as string;
            return null;
        }
        
        private void SetName(
            System.Collections.ArrayList names,
            int sortedCount,
            int shift,
            int mask,
            string name) {
            // A null name clears only this field's bits to zero, which means no name; the other
            // two fields stay as they are.
            if (name == null) {
                packedValue
                    &= ~(mask << shift);
                return;
            }
            // Searches only the sorted prefix with the default comparer; a negative result just
            // means the name was not found there.
            int index = names.BinarySearch(0, sortedCount,
                name, null);
            // Falls back to a linear search from sortedCount onward, which finds names appended
            // earlier or in the unsorted tail.
            if (index < 0)
                index = names.IndexOf(name,
                    sortedCount);
            // An unknown name is appended to the shared list, and Add returns its new position.
            if (index < 0)
                index = names.Add(name);
            // Clears the old field bits, then ORs in (position + 1) shifted into place. Example:
            // position 4 with shift 8 stores 5<<8 = 1280.
            packedValue
                = (index + 1 << shift)
                    | packedValue
                        & ~(mask << shift);
        }
        
        /// <summary>
        /// Uses the literal 255 as its mask. Setting a non-null value makes ThemeHandle take the
        /// SetWindowTheme path for this renderer.
        /// </summary>
        public string StateName  {
            get {
                return GetName(
                    stateNames,
                    StateNameShift, 255);
            }
            set {
                SetName(
                    stateNames,
                    StateNameSortedCount,
                    StateNameShift, 255, value);
            }
        }
        
        /// <summary>
        /// This name is the class list that ThemeHandle passes to OpenThemeData.
        /// </summary>
        public string PartName {
            get {
                return GetName(
                    partNames,
                    8, PartNameMask);
            }

            set {
                SetName(
                    partNames,
                    PartNameSortedCount,
                    8, PartNameMask, value);
            }
        }
        
        /// <summary>
        /// Covers the low 8 bits. The setter keeps only value &amp; 255, so 300 is stored as 44 and
        /// the name fields are untouched.
        /// </summary>
        public int PartState {
            get {
                return packedValue & 255;
            }

            set {
                packedValue
                    = (packedValue & ~255)
                        | value & 255;
            }
        }

        ///<summary>Рисует фон элемента темы на указанном контексте отображения, если он поддерживается системой</summary>
        public void DrawBackground(
            System.Drawing.Graphics graphics, int state,
            System.Drawing.Rectangle bounds) {
            // Passes bounds as the clip rectangle too, so nothing outside bounds is painted.
            DrawBackground(graphics, state,
                bounds, bounds);
        }
        
        ///<summary>Рисует фон элемента темы на указанном контексте отображения, если он поддерживается системой</summary>
        public void DrawBackground(
            System.Drawing.Graphics graphics, int state,
            System.Drawing.Rectangle bounds,
            System.Drawing.Rectangle clipRect) {
            // acquired stays zero until GetHdc returns, so the finally block releases only a
            // device context that was actually obtained.
            if (IsThemeSupported) {
                nint acquired = System.IntPtr.Zero;
                try {
                    nint hdc = graphics.GetHdc();
                    acquired = hdc;
                    DrawBackgroundCore(hdc, state,
                        bounds, clipRect);
                } finally {
                    if (acquired != System.IntPtr.Zero)
                        graphics.ReleaseHdc(acquired);
                }
            }
        }
        
        ///<summary>Рисует фон элемента темы на указанном контексте отображения, если он поддерживается системой</summary>
        public void DrawBackground(
            nint hdc, int state,
            System.Drawing.Rectangle bounds,
            System.Drawing.Rectangle clipRect) {
            // The caller owns hdc here, so this overload has no GetHdc/ReleaseHdc pair.
            if (IsThemeSupported)
                DrawBackgroundCore(hdc,
                    state, bounds,
                    clipRect);
        }
        
        private void DrawBackgroundCore(
            nint hdc,
            int state,
            System.Drawing.Rectangle bounds,
            System.Drawing.Rectangle clipRect) {
            // Opens a handle for this call or borrows a cached one, and skips drawing when
            // OpenThemeData returned zero. The using block closes uncached handles right after the
            // draw.
            using (ThemeHandle theme = new ThemeHandle(this)) {
                if (theme.IsValid) {
                    NativeMethods.NativeRect r1 = new NativeMethods.NativeRect(bounds);
                    NativeMethods.NativeRect r2 = new NativeMethods.NativeRect(clipRect);
                    int nResult = NativeMethods.UxThemeNative.DrawThemeBackground(
                            theme.Handle,
                            hdc,
                            PartState,
                            state,
                            ref r1, ref r2);
                }
            }
        }
        
        ///<summary>Рисует фон элемента темы на указанном контексте отображения с дополнительными флагами</summary>
        public void DrawBackground(
            nint hdc, int state,
            System.Drawing.Rectangle bounds,
            System.Drawing.Rectangle clipRect,
            AccessFlags flags) {
            if (IsThemeSupported)
            using (ThemeHandle theme = new ThemeHandle(this)) {
                if (theme.IsValid) {
                    // When Option64 is set, the DC's window origin is read and both rectangles are
                    // shifted by twice that origin. The bit is then cleared so uxtheme never
                    // receives it. Example: origin (5,3) moves both rectangles by (10,6).
                    if ((flags & AccessFlags.Option64) == AccessFlags.Option64) {
                        var origin = new NativeMethods.NativePoint();
                        NativeMethods.GetWindowOrgEx(hdc, out origin);
                        bounds.Offset(origin.X * 2, origin.Y * 2);
                        clipRect.Offset(origin.X * 2, origin.Y * 2);
                        flags &= ~AccessFlags.Option64;
                    }
                    NativeMethods.NativeRect r1 = new NativeMethods.NativeRect(bounds);
                    NativeMethods.NativeDrawParams omtPs;
                    // StructSize must hold the marshalled size of the struct; the flags and clip
                    // rectangle travel inside the struct rather than as separate arguments.
                    omtPs.StructSize = System.Runtime.InteropServices.Marshal
                        .SizeOf(typeof(NativeMethods.NativeDrawParams));
                    omtPs.Flags = (int)flags;
                    omtPs.ClipRect = new NativeMethods.NativeRect(clipRect);
                    int nResult = NativeMethods.UxThemeNative.DrawThemeBackgroundEx(
                            theme.Handle,
                            hdc,
                            PartState,
                            state,
                            ref r1, ref omtPs);
                }
            }
        }
        
        ///<summary>Рисует текст в стиле темы</summary>
        public void DrawText(
            nint hdc, int state,
            System.Drawing.Rectangle bounds,
            string text, bool grayed,
            ImageFlags flags) {
            // Skips drawing when themes are unsupported, the text is null or empty, or hdc is
            // zero. The full string length is passed as the character count, and grayed becomes 1
            // or 0 in the second flags argument.
            if (IsThemeSupported
                && text != null
                && text.Length > 0
                && hdc != System.IntPtr.Zero)
                using (ThemeHandle theme = new ThemeHandle(this)) {
                    if (theme.IsValid) {
                        NativeMethods.NativeRect r1 = new NativeMethods.NativeRect(bounds);
                        int nResult = NativeMethods.UxThemeNative.DrawThemeText(
                            theme.Handle, hdc,
                            PartState, state, text, text.Length,
                            (int)flags, grayed ? 1 : 0, ref r1);
                    }
                }
        }
        
        ///<summary>Получает значение цвета для указанных свойств темы</summary>
        public System.Drawing.Color GetColor(int state,
            StatusCode property) {
            // Casts the enum to the raw property id and shares the lookup path with GetTextColor.
            return GetColorCore(state,
                (int)property);
        }

        ///<summary>Получает цвет текста для указанного состояния темы</summary>
        public System.Drawing.Color GetTextColor(int state) {
            // Uses the fixed property id 3803 through the same lookup as GetColor.
            return GetColorCore(state, 3803);
        }
        
        private System.Drawing.Color GetColorCore(
            int state,
            int propertyId) {
            // Returns Color.Red when themes are unsupported, when the handle could not be opened,
            // or when GetThemeColor returns nonzero. Otherwise it converts the returned Win32
            // color with ColorTranslator.FromWin32.
            if (IsThemeSupported) {
                int color;
                using (ThemeHandle theme = new ThemeHandle(this))
                    if (theme.IsValid
                        && NativeMethods.UxThemeNative.GetThemeColor(theme.Handle, PartState,
                                state, propertyId, out color)
                        == 0)
                        return System.Drawing.ColorTranslator.FromWin32(color);
            }
            return System.Drawing.Color.Red;
        }

        ///<summary>Получает целочисленное значение указанного свойства темы</summary>
        public int GetInt(
            int state, NotifyCode property) {
            // Returns 0 when themes are unsupported, the handle is invalid or GetThemeMetric
            // returns nonzero; a zero HDC is passed to the native call.
            if (IsThemeSupported) {
                using (ThemeHandle theme = new ThemeHandle(this)) {
                    if (theme.IsValid) {
                        int value;
                        if (NativeMethods.UxThemeNative.GetThemeMetric(
                                    theme.Handle,
                                    System.IntPtr.Zero, PartState,
                                    state,
                                    (int)property, out value)
                            == 0)
                            return value;
                    }
                }
            }
            return 0;
        }

        ///<summary>Получает строковое значение (имя файла) указанного свойства темы</summary>
        public string GetString(
            int state, CommandCode property) {
            if (IsThemeSupported) {
                using (ThemeHandle theme = new ThemeHandle(this)) {
                    if (theme.IsValid) {
                        // The buffer holds 128 NUL characters but only 127 are offered to the
                        // native call, so the last character stays NUL. The result is cut at the
                        // first NUL, and null comes back on any failure.
                        var buffer = new string('\0', 128);
                        int nResult = NativeMethods.UxThemeNative.GetThemeFilename(
                                    theme.Handle,
                                    PartState,
                                    state,
                                    (int)property, buffer, buffer.Length - 1);
                        if (nResult == 0)
                            return buffer.Substring(0, buffer.IndexOf('\0'));
                    }
                }
            }
            return null;
        }

        ///<summary>Получает прямоугольник области содержимого с учетом полей указанного свойства темы</summary>
        public System.Drawing.Rectangle GetMargins(
            int state,
            System.Drawing.Rectangle bounds,
            EventCode property) {
            // Margins arrive as left, right, top, bottom. Example: bounds (10,10,100×50) with
            // margins {2,3,4,5} give FromLTRB(12,14,107,55), which is 95×41. On any failure the
            // original bounds are returned unchanged.
            if (IsThemeSupported)
                using (ThemeHandle theme = new ThemeHandle(this)) {
                    if (theme.IsValid) {
                        var r = new NativeMethods.NativeRect(bounds);
                        int[] m = new int[4];
                        if (NativeMethods.UxThemeNative.GetThemeMargins(theme.Handle, System.IntPtr.Zero,
                            PartState, state,
                            (int)property, ref r, m)
                            == 0)
                            return System.Drawing.Rectangle.FromLTRB(
                                bounds.X + m[0],
                                bounds.Y + m[2],
                                bounds.Right - m[1],
                                bounds.Bottom - m[3]);
                    }
                }
            return bounds;
        }

        ///<summary>Получает прямоугольник области содержимого для фона указанного шаблона</summary>
        public System.Drawing.Rectangle GetBackgroundContentRect(
            nint hdc, int state,
            System.Drawing.Rectangle bounds) {
            // Returns the content rectangle that uxtheme computes from bounds, or bounds itself
            // when themes are unsupported or the call fails.
            if (IsThemeSupported)
                using (ThemeHandle theme = new ThemeHandle(this)) {
                    if (theme.IsValid) {
                        var r = new NativeMethods.NativeRect(bounds);
                        NativeMethods.NativeRect rr;
                        if (NativeMethods.UxThemeNative.GetThemeBackgroundContentRect(theme.Handle, hdc,
                                        PartState, state, ref r, out rr)
                            == 0)
                            return rr.ToRectangle();
                    }
                }
            return bounds;
        }

        ///<summary>Получает нужный размер для фона указанного шаблона</summary>
        public System.Drawing.Size GetPartSize(nint hdc,
            int state,
            DrawPhase sizeType) {
            // Passes a zero rectangle pointer and forwards sizeType unchanged; the result is read
            // from the X and Y fields of a NativePoint. Size.Empty is returned on any failure.
            if (IsThemeSupported)
                using (ThemeHandle theme = new ThemeHandle(this)) {
                    if (theme.IsValid) {
                        NativeMethods.NativePoint size;
                        if (NativeMethods.UxThemeNative.GetThemePartSize(theme.Handle, hdc,
                                    PartState, state,
                                    System.IntPtr.Zero, sizeType, out size)
                            == 0)
                            return new System.Drawing.Size(size.X,
                                size.Y);
                    }
                }
            return System.Drawing.Size.Empty;
        }
        
        ///<summary>Вспомогательное окно, дескриптор которого используется для открытия данных темы</summary>
        private class ThemeHostControl
        : System.Windows.Forms.Control {
            public ThemeHostControl() {
                // Creates the window right away, so the host's handle is available as soon as
                // EnsureInitialized stores it.
                CreateControl();
            }
        }

        ///<summary>Вспомогательный класс для отслеживания события изменения темы WM_THEMECHANGED</summary>
        private class ThemeChangeWatcher
        : ThemeHostControl {
            public ThemeChangeWatcher() {
            }
            
            ///<summary>Обрабатывает системное сообщение</summary>
            protected override void WndProc(ref System.Windows.Forms.Message m) {
                // On message 794 the watcher resets the shared static state before default
                // processing, so the next themed call runs detection again and reopens handles.
                if (m.Msg == 794)
                    ThemeRenderer.ResetState();
                base.WndProc(ref m);
            }
        }
        
        ///<summary>Дескриптор данных темы, при необходимости берущийся из кэша</summary>
        private struct ThemeHandle : System.IDisposable {
            /// <summary>
            /// True for handles owned by themeCache; Dispose skips these so they stay open for
            /// later renderers.
            /// </summary>
            private bool cached;
            /// <summary>
            /// Shared across all handles, it records the last name applied to themeWindow, so
            /// SetWindowTheme runs only when the name actually changes.
            /// </summary>
            private static string currentWindowTheme;
            private nint handle;

            public ThemeHandle(
                ThemeRenderer renderer) {
                // Any nonzero bit in the state name field selects the state path; the part name is
                // then opened uncached.
                bool hasStateName = renderer.packedValue
                    >> StateNameShift != 0;
                if (hasStateName) {
                    string name = renderer.StateName;
                    // Compares with string ==, so equal text skips a repeated SetWindowTheme call;
                    // the assignment records the new name as part of the call.
                    if (name != currentWindowTheme) {
                        int result = NativeMethods.UxThemeNative.SetWindowTheme(
                                themeWindow.Handle,
                                currentWindowTheme = name, null);
                    }
                } else {
                    // Extracts the part index again. An index within the cache's length uses the
                    // cache; index 0 or a larger index falls through to the uncached open.
                    int part = renderer.packedValue
                        >> 8 & PartNameMask;
                    if (part > 0
                        && part <= themeCache.Length) {
                        --part;
                        // The entry is a copy of the struct, so writing it back on the later line
                        // is what stores the newly opened handle in the array.
                        var entry = themeCache[part];
                        // A zero slot is filled lazily from cachedThemeWindow. If the open fails,
                        // the slot stays zero and the open is tried again next time.
                        if (entry.handle == System.IntPtr.Zero) {
                            entry.handle
                                = NativeMethods.UxThemeNative.OpenThemeData(
                                    cachedThemeWindow.Handle,
                                    renderer.PartName);
                            themeCache[part] = entry;
                        }
                        handle = entry.handle;
                        cached = true;
                        return;
                    }
                }
                // Reached for state names, for part index 0 (PartName is then null), and for
                // indexes beyond the cache. The handle is opened on themeWindow, and Dispose
                // closes it.
                nint opened
                    = NativeMethods.UxThemeNative.OpenThemeData(
                        themeWindow.Handle,
                        renderer.PartName);
                handle = opened;
                cached = false;
            }
            
            ///<summary>Определяет, создан ли указанный объект</summary>
            public bool IsValid {
                get {
                    return handle != System.IntPtr.Zero;
                }
            }
            
            ///<summary>Возвращает дескриптор указанного объекта</summary>
            public nint Handle {
                get {
                    return handle;
                }
            }
            
            public void Dispose() {
                // Only handles from the uncached path are closed; cached handles remain in
                // themeCache.
                if (!cached)
                    NativeMethods.UxThemeNative.CloseThemeData(handle);
            }
        }
        
        private class NativeMethods {
            [System.Runtime.InteropServices.DllImport("comctl32.dll", EntryPoint = "DllGetVersion")]
            public static extern int DllGetVersion(
                    ref OsVersionInfo versionInfo);
            [System.Runtime.InteropServices.DllImport("gdi32.dll", EntryPoint = "GetWindowOrgEx")]
            public static extern bool GetWindowOrgEx(nint hdc,
                                                     out NativePoint origin);
        
            /// <summary>
            /// Matches the Win32 left/top/right/bottom layout. The constructor takes Right and
            /// Bottom from the Rectangle, so a zero-width rectangle gives Left equal to Right.
            /// </summary>
            public struct NativeRect {
                public int Left, Top, Right, Bottom;
                public NativeRect(System.Drawing.Rectangle rectangle) {
                    Left = rectangle.Left;
                    Top = rectangle.Top;
                    Right = rectangle.Right;
                    Bottom = rectangle.Bottom;
                }
                /// <summary>
                /// Reverses the constructor. Example: left 12, top 14, right 107, bottom 55 becomes
                /// X 12, Y 14, width 95, height 41.
                /// </summary>
                public System.Drawing.Rectangle ToRectangle() {
                    return System.Drawing.Rectangle.FromLTRB(Left, Top, Right,
                        Bottom);
                }
                public override string ToString() {
                    return ToRectangle().ToString();
                }
            }
        
            ///<summary>Функции библиотеки uxtheme</summary>
            [System.Security.SuppressUnmanagedCodeSecurity]
            public sealed class UxThemeNative {
                [System.Runtime.InteropServices.DllImport("uxtheme", EntryPoint = "OpenThemeData", CharSet = System.Runtime.InteropServices.CharSet.Unicode)]
                public static extern nint OpenThemeData(nint hwnd,
                                                        [System.Runtime.InteropServices.MarshalAs(
                                                            System.Runtime.InteropServices.UnmanagedType.LPWStr)] string classList);
                [System.Runtime.InteropServices.DllImport("uxtheme", EntryPoint = "CloseThemeData", CharSet = System.Runtime.InteropServices.CharSet.Unicode)]
                public static extern bool CloseThemeData(nint hTheme);
                [System.Runtime.InteropServices.DllImport("uxtheme", EntryPoint = "DrawThemeBackground", CharSet = System.Runtime.InteropServices.CharSet.Unicode)]
                public static extern int DrawThemeBackground(nint hTheme,
                                                             nint hdc,
                                                             int partId,
                                                             int stateId,
                                                             ref NativeRect rect,
                                                             ref NativeRect clipRect);
                [System.Runtime.InteropServices.DllImport("uxtheme", EntryPoint = "DrawThemeBackgroundEx", CharSet = System.Runtime.InteropServices.CharSet.Unicode)]
                public static extern int DrawThemeBackgroundEx(nint hTheme,
                                                               nint hdc,
                                                               int partId,
                                                               int stateId,
                                                               ref NativeRect rect,
                                                               ref NativeDrawParams options);
                [System.Runtime.InteropServices.DllImport("uxtheme", EntryPoint = "DrawThemeParentBackground", CharSet = System.Runtime.InteropServices.CharSet.Unicode)]
                public static extern int DrawThemeParentBackground(nint hwnd,
                                                                   nint hdc,
                                                                   ref NativeRect rect);
                [System.Runtime.InteropServices.DllImport("uxtheme", EntryPoint = "GetThemeColor", CharSet = System.Runtime.InteropServices.CharSet.Unicode)]
                public static extern int GetThemeColor(nint hTheme, int partId,
                                                       int stateId,
                                                       int propertyId,
                                                       out int color);
                [System.Runtime.InteropServices.DllImport("uxtheme", EntryPoint = "GetThemeMargins", CharSet = System.Runtime.InteropServices.CharSet.Unicode)]
                public static extern int GetThemeMargins(nint hTheme,
                                                         nint hdc,
                                                         int partId,
                                                         int stateId,
                                                         int propertyId,
                                                         ref NativeRect rect,
                                                         int[] margins);
                [System.Runtime.InteropServices.DllImport("uxtheme", EntryPoint = "GetThemeMetric", CharSet = System.Runtime.InteropServices.CharSet.Unicode)]
                public static extern int GetThemeMetric(nint hTheme,
                                                        nint hdc,
                                                        int partId,
                                                        int stateId,
                                                        int propertyId,
                                                        out int value);
                [System.Runtime.InteropServices.DllImport("uxtheme", EntryPoint = "GetThemeBackgroundContentRect", CharSet = System.Runtime.InteropServices.CharSet.Unicode)]
                public static extern int GetThemeBackgroundContentRect(nint hTheme,
                                                                       nint hdc,
                                                                       int partId,
                                                                       int stateId,
                                                                       ref NativeRect boundingRect,
                                                                       out NativeRect contentRect);
                [System.Runtime.InteropServices.DllImport("uxtheme", EntryPoint = "GetThemePartSize", CharSet = System.Runtime.InteropServices.CharSet.Auto)]
                public static extern int GetThemePartSize(nint hTheme,
                                                          nint hdc,
                                                          int partId,
                                                          int stateId, nint rect,
                                                          DrawPhase sizeType,
                                                          out NativePoint size);
                [System.Runtime.InteropServices.DllImport("uxtheme", EntryPoint = "DrawThemeText", CharSet = System.Runtime.InteropServices.CharSet.Unicode)]
                public static extern int DrawThemeText(nint hTheme,
                                                       nint hdc,
                                                       int partId,
                                                       int stateId,
                                                       [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPWStr
                                                            )] string text, int charCount,
                                                       int textFlags, int textFlags2,
                                                       ref NativeRect rect);
                [System.Runtime.InteropServices.DllImport("uxtheme", EntryPoint = "GetThemeFilename", CharSet = System.Runtime.InteropServices.CharSet.Unicode)]
                public static extern int GetThemeFilename(nint hTheme,
                                                          int partId,
                                                          int stateId,
                                                          int propertyId,
                                                          [System.Runtime.InteropServices.MarshalAs(
                                                               System.Runtime.InteropServices.UnmanagedType.LPWStr
                                                           )] string fileName, int maxChars);
                [System.Runtime.InteropServices.DllImport("uxtheme", EntryPoint = "GetCurrentThemeName", ExactSpelling = true, CharSet = System.Runtime.InteropServices.CharSet.Unicode)]
                public static extern int GetCurrentThemeName(string themeFileName,
                                                             int maxNameChars,
                                                             string colorBuffer,
                                                             int maxColorChars,
                                                             string sizeBuffer, int maxSizeChars);
                [System.Runtime.InteropServices.DllImport("uxtheme", EntryPoint = "IsAppThemed", ExactSpelling = true)]
                public static extern bool IsAppThemed();
                [System.Runtime.InteropServices.DllImport("uxtheme", EntryPoint = "SetWindowTheme", CharSet = System.Runtime.InteropServices.CharSet.Unicode)]
                public static extern int SetWindowTheme(nint hwnd,
                                                        string subAppName, string subIdList);
                [System.Runtime.InteropServices.DllImport("uxtheme", EntryPoint = "IsThemeActive", CharSet = System.Runtime.InteropServices.CharSet.Unicode)]
                public static extern bool IsThemeActive();
                [System.Runtime.InteropServices.DllImport("uxtheme", EntryPoint = "GetThemeAppProperties", CharSet = System.Runtime.InteropServices.CharSet.Unicode)]
                public static extern int GetThemeAppProperties();
                /// <summary>
                /// The private constructor stops the import class from being instantiated; only its
                /// static members are used.
                /// </summary>
                private UxThemeNative() {
                }
            }
            
            ///<summary>Параметры для DrawThemeBackgroundEx</summary>
            public struct NativeDrawParams {
                /// <summary>
                /// The field order is the marshalled layout: size, then flags, then the clip
                /// rectangle.
                /// </summary>
                public int StructSize, Flags;
                public NativeRect ClipRect;
            }
            
            public struct NativePoint {
                /// <summary>
                /// Serves both as a point (the window origin) and as a size (the part size), with X
                /// as the width and Y as the height.
                /// </summary>
                public int X, Y;
            }
        
            public struct OsVersionInfo {
                /// <summary>
                /// The field order is what DllGetVersion receives; GetComCtlVersion sets Size
                /// before the call and reads the three version fields afterwards.
                /// </summary>
                public int Size, MajorVersion, MinorVersion, BuildNumber, PlatformId;
            }
        }
    }
}
