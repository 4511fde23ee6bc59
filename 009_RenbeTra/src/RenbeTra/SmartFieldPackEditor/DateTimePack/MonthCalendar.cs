using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing;
using System.Globalization;
using System.Runtime.InteropServices;
using Microsoft.Win32;
using Licensing;

namespace RenbeTra.SmartFieldPackEditor.DateTimePack
{
    /// <summary>
    /// Represents a Windows calendar control.
    /// </summary>
    /// <remarks>
    /// <para>You can choose to override this class instead of the "Calendar" class. In that
    /// case, you can use the factory method "MonthCalendarFactory.CreateCalendar()" to
    /// instanciate a calendar from the derived class of the class MonthCalendar that you
    /// want to use (see classes DateTimePicker and DateTimePickerPlus).
    /// </para>
    /// </remarks>
    public class MonthCalendar : Control
    {
        #region Class members

        //----------------------------
        // Some properties backers
        //----------------------------
        private BorderStyle borderStyle = BorderStyle.FixedSingle;
        private int rowGapHeight = 0;
        private Rectangle headerRect;
        private Rectangle monthNameRect;
        private Rectangle clearButtonRect;
        private Rectangle nextMonthRect;
        private Rectangle prevYearRect;
        private Rectangle yearRect;
        private Rectangle nextYearRect;
        private Rectangle todayButtonRect;
        private CustomDrawManager drawManager;
        private bool showTodayButton = false;
        private bool showClearButton = false;
        private Timer navigationTimer;
        private int timerInterval = 0;
        private Rectangle footerRect;
        private Rectangle prevMonthRect;

        //---------------------------
        // Misceallenous fields
        //---------------------------
        private System.Globalization.CultureInfo cultureInfo = (System.Globalization.CultureInfo)System.Globalization.CultureInfo.CurrentCulture.Clone();
        private MonthCalendar.HitTestInfo mouseOverArea = new MonthCalendar.HitTestInfo(MonthCalendar.HitArea.Nowhere);
        private MonthCalendar.HitTestInfo mouseClickArea = new MonthCalendar.HitTestInfo(MonthCalendar.HitArea.Nowhere);
        private Rectangle[] dayNameRects = new Rectangle[7];
        private Rectangle[,] dayRects = new Rectangle[6, 7];   // the order is row, column (so [row, column])
        private DateTime? date = DateTime.Today;

        //---------------------------
        // Variables for properties
        //---------------------------
        private int minimumColumnGapWidth = 3;
        private string todayLabel = StringTable.ReadString(4076);
        private string clearLabel = StringTable.ReadString(4087);
        private Color titleBackColor = SystemColors.ActiveCaption;
        private Color titleForeColor = SystemColors.ActiveCaptionText;
        private Color trailingForeColor = SystemColors.GrayText;
        private Color dayNamesForeColor = SystemColors.WindowText;
        private Color selectedDateBackColor = SystemColors.Highlight;
        private Color selectedDateForeColor = SystemColors.HighlightText;
        private Color todayRectColor = Color.Red;
        private DateTime minDate = System.Windows.Forms.DateTimePicker.MinimumDateTime;
        private DateTime maxDate = System.Windows.Forms.DateTimePicker.MaximumDateTime;
        private double yearStep = 1;

        #endregion

        #region Constructors

        /// <summary>
        /// Create an instance of a MonthCalendar.
        /// </summary>
        public MonthCalendar()
        {
            DrawManager = new CustomDrawManager();

            BackColor = SystemColors.Window;

            SetStyle(ControlStyles.UserPaint, true);
            SetStyle(ControlStyles.AllPaintingInWmPaint, true);
            SetStyle(Helpers.DoubleBufferStyle, true);
            SetStyle(ControlStyles.SupportsTransparentBackColor, true);

            UpdateStyles();

            SystemEvents.UserPreferenceChanged += new UserPreferenceChangedEventHandler(OnSystemEventsUserPreferenceChanged);

            this.PaddingChanged += new EventHandler(HandlePaddingChanged);
        }

        #endregion

        #region Events

        /// <summary>
        /// Event called when the ValueChanged is changed.
        /// </summary>
        public event EventHandler ValueChanged
        {
            add { valueChangedHandler = (EventHandler)System.Delegate.Combine(valueChangedHandler, value); }
            remove { valueChangedHandler = (EventHandler)System.Delegate.Remove(valueChangedHandler, value); }
        }
        private EventHandler valueChangedHandler;

        /// <summary>
        /// Event called just before the value is changed.
        /// </summary>
        public event ValueChangingEventHandler ValueChanging
        {
            add { valueChangingHandler = (ValueChangingEventHandler)System.Delegate.Combine(valueChangingHandler, value); }
            remove { valueChangingHandler = (ValueChangingEventHandler)System.Delegate.Remove(valueChangingHandler, value); }
        }
        private ValueChangingEventHandler valueChangingHandler;

        public delegate void ValueChangingEventHandler(object sender, ValueChangingEventArgs e);

        /// <summary>
        /// Occurs when the Clear button is clicked.
        /// </summary>
        public event EventHandler ClearButtonClicked
        {
            add { clearButtonClickedHandler = (EventHandler)System.Delegate.Combine(clearButtonClickedHandler, value); }
            remove { clearButtonClickedHandler = (EventHandler)System.Delegate.Remove(clearButtonClickedHandler, value); }
        }
        private EventHandler clearButtonClickedHandler;

        /// <summary>
        /// Occurs when the Today button is clicked.
        /// </summary>
        public event EventHandler TodayButtonClicked
        {
            add { todayButtonClickedHandler = (EventHandler)System.Delegate.Combine(todayButtonClickedHandler, value); }
            remove { todayButtonClickedHandler = (EventHandler)System.Delegate.Remove(todayButtonClickedHandler, value); }
        }
        private EventHandler todayButtonClickedHandler;

        #endregion

        #region Properties

        /// <summary>
        /// Rectangle where the names of the days are displayed.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public Rectangle DayNamesRect
        {
            get { return dayNamesRect; }
        }
        private Rectangle dayNamesRect;

        /// <summary>
        /// Rectangle where the names of the days are displayed.
        /// </summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public Rectangle DayNamesInternalRect
        {
            get
            {
                return new Rectangle(
                    this.dayNameRects[0].Left,
                    this.dayNameRects[0].Top,
                    this.dayNameRects[6].Right - this.dayNameRects[0].Left,
                    this.dayNameRects[0].Height);
            }
        }

        /// <summary>
        /// Gets a value indicating if the Today date is enabled within the MinDate to
        /// MaxDate range.
        /// </summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public bool IsTodayEnabled
        {
            get
            {
                return ((DateTime.Today >= this.MinDate) && (DateTime.Today <= this.MaxDate));
            }
        }

        /// <summary>
        /// Gets the default space between the edges of the control and the text it contains.
        /// </summary>
        protected override Padding DefaultPadding
        {
            get { return new Padding(4, 0, 4, 4); }
        }

        /// <summary>
        /// We need to overide this property because our default is different than the .Net Control class
        /// </summary>
        [DefaultValue(typeof(Color), "Window")]
        public override Color BackColor
        {
            get
            {
                return base.BackColor;
            }
            set
            {
                base.BackColor = value;
            }
        }

        /// <summary>
        /// Gets a value that indicates whether the control is currently displayed or not.
        /// </summary>
        /// <value>This property always return false.</value>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual bool IsDroppedDown
        {
            get { return false; }
        }

        /// <summary>
        /// Gets or sets the selected date expressed as an object.
        /// </summary>
        /// <seealso cref="Date"/>
        [Description("Current date selected in the control, or null if none has been selected.")]
        [Category("Data")]
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]  // Prevent losing information
        public object Value
        {
            get { return date; }
            set
            {
                // Nullable Equals against a boxed value compares the underlying DateTime, so both
                // sides null, or equal dates, raise no events.
                if (!date.Equals(value))
                {
                    ValueChangingEventArgs e = new ValueChangingEventArgs(value);

                    this.OnValueChanging(this, e);

                    if (!e.Cancel)
                    {
                        // A ValueChanging handler may replace the proposed value. The replacement
                        // is clamped to MinDate..MaxDate below and is not validated otherwise.
                        value = e.NewValue;

                        // Values outside the range are clamped instead of rejected. ValueChanged
                        // still fires with the clamped date.
                        if (value == null)
                            date = null; // We accept null
                        else if ((DateTime)value < this.MinDate)
                            date = this.MinDate;
                        else if ((DateTime)value > this.MaxDate)
                            date = this.MaxDate;
                        else
                            date = (DateTime?)value;

                        Invalidate();
                        this.OnValueChanged();
                    }
                }
            }
        }

        /// <summary>
        /// Gets or sets the currenlty selected date.
        /// </summary>
        [Editor("System.ComponentModel.Design.DateTimeEditor, System.Design", typeof(System.Drawing.Design.UITypeEditor))]
        [Category("Data")]
        [Description("Current date selected in the calendar, or null if none has been selected")]
        public DateTime? Date
        {
            get { return date; }
            set { this.Value = value; }
        }

        /// <summary>
        /// Gets the absolute minimum date supported by this calendar.
        /// </summary>
        /// <returns>The minimum date that this calendar supports. This property is read-only.</returns>
        [Description("Represents the absolute minimum date that the control can display.")]
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public DateTime AbsoluteMinDate
        {
            get { return this.cultureInfo.Calendar.MinSupportedDateTime; }
        }

        /// <summary>
        /// Gets the absolute maximum date supported by this calendar.
        /// </summary>
        /// <returns>The maximum date that this calendar supports. This property is read-only.</returns>
        [Description("Represents the absolute maximum date that the control can display.")]
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public DateTime AbsoluteMaxDate
        {
            get { return this.cultureInfo.Calendar.MaxSupportedDateTime; }
        }

        /// <summary>
        /// Gets or sets the minimum date allowed in the calendar.
        /// </summary>
        [Category("Behavior")]
        [TypeConverter(typeof(DateTimeConverter))]
        [Description("The minimum date that can be selected in the control.")]
        public DateTime MinDate
        {
            get { return this.minDate; }
            set
            {
                if (this.minDate != value)
                {
                    // Check values

                    if (value >= this.maxDate)
                        return;

                    if (value < this.AbsoluteMinDate)
                        return;

                    // Assign value

                    this.minDate = value;

                    // If the current date is not accessible anymore then set the Value to the new minimum

                    if ((this.date < this.minDate))
                        this.Value = this.minDate;

                    // Apply changes

                    this.RecalculateDimensions();

                    this.Refresh();
                }
            }
        }

        /// <summary>
        /// Gets or sets the maximum date allowed in the calendar.
        /// </summary>
        [Category("Behavior")]
        [Description("The maximum date that can be selected in the control.")]
        [TypeConverter(typeof(DateTimeConverter))]
        public DateTime MaxDate
        {
            get { return this.maxDate; }
            set
            {
                // DateTime.MinValue (default(DateTime)) is taken to mean no limit and maps to the
                // calendar's maximum supported date.
                if (value == DateTime.MinValue)
                    value = AbsoluteMaxDate.Date;

                if (this.maxDate != value)
                {
                    // Check value

                    if (value <= this.minDate)
                        return;

                    if (value > this.AbsoluteMaxDate)
                        return;

                    // Assign value

                    this.maxDate = value;

                    // If the current date is not accessible anymore then set the Value to the new maximum

                    if ((this.date > this.maxDate))
                        this.Value = this.maxDate;

                    // Apply changes

                    this.RecalculateDimensions();
                    this.Refresh();
                }
            }
        }

        /// <summary>
        /// Get the creation parameters for the control.
        /// </summary>
        /// <remarks>
        /// We need to overide this property to get the right BorderStyle. We can't rely
        /// on the default implementation because the Calendar class doesn't expose a
        /// BorderStyle property and the default BackColor is wrong.
        /// <para>
        /// For windows XP systems, we don't take the border into account when sizing the
        /// control. For older systems (Win2K and 9x), we need to shrink the control's
        /// rectangle a bit more to stay as small as possible.
        /// </para>
        /// <para>
        /// To get the border pixel sizes, we use the properties
        /// <see cref="SystemInformation.Border3DSize">SystemInformation.Border3DSize</see> and
        /// <see cref="SystemInformation.BorderSize">SystemInformation.BorderSize</see>.
        /// </para>
        /// </remarks>
        protected override CreateParams CreateParams
        {
            [System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.LinkDemand, Flags = System.Security.Permissions.SecurityPermissionFlag.UnmanagedCode)]
            get
            {
                CreateParams cp = base.CreateParams;
                bool windowsXPStyleRequested;

                // Whether visual styles are on. When they are, a 3D
                // border is drawn as a single border rather than WS_EX_CLIENTEDGE.
                if (Environment.Version.Major == 1)
                    windowsXPStyleRequested = ThemeRenderer.IsAppThemed;
                else
                    windowsXPStyleRequested = Application.RenderWithVisualStyles;


                switch (this.borderStyle)
                {
                    case BorderStyle.FixedSingle:
                        cp.Style |= Win32Calls.WS_BORDER;
                        break;
                    case BorderStyle.Fixed3D:
                        if (windowsXPStyleRequested)
                            cp.Style |= Win32Calls.WS_BORDER;
                        else
                            cp.ExStyle |= Win32Calls.WS_EX_CLIENTEDGE;
                        break;
                }

                return cp;
            }
        }

        /// <summary>
        /// Gets the preferred height of the control.
        /// </summary>
        [Browsable(false)]
        public int PreferredHeight
        {
            get
            {
                int height = this.FontHeight;

                if (this.borderStyle != BorderStyle.None)
                    height += SystemInformation.BorderSize.Height * 4 + 3;

                return height;
            }
        }

        /// <summary>
        /// Gets the default size of the MonthCalendar control.
        /// </summary>
        /// <returns>A point representing the size of the control.</returns>
        protected override Size DefaultSize
        {
            get { return this.GetCalendarSize(); }
        }

        /// <summary>
        /// Gets or sets the size and location of the control, in its parent's coordinates.
        /// </summary>
        [Localizable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public new Size Size
        {
            get { return base.Size; }
            set { base.Size = value; }
        }

        /// <summary>
        /// Gets or sets the border style for the MonthCalendar control.
        /// </summary>
        [Category("Appearance")]
        [Description("Border style that can be 3D (2 pixels), flat (1 pixel) or none.")]
        [DefaultValue(BorderStyle.FixedSingle)]
        public BorderStyle BorderStyle
        {
            get { return this.borderStyle; }
            set
            {
                this.borderStyle = value;
                // RecreateHandle reapplies CreateParams with the new border. Redraw is suspended
                // around it and around the resize to avoid flicker.
                this.BeginUpdate();
                this.RecreateHandle();
                this.UpdateSize();
                this.EndUpdate();
            }
        }

        /// <summary>
        /// Gets or sets the background image of the control.
        /// </summary>
        /// <remarks>
        /// Not implemented in this version of the control (except declaration).
        /// </remarks>
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override Image BackgroundImage
        {
            get { return base.BackgroundImage; }
            set { base.BackgroundImage = value; }
        }

        /// <summary>
        /// Gets or sets the background image layout as defined in the ImageLayout enumeration.
        /// </summary>
        /// <remarks>
        /// Not implemented in this version of the control (except declaration).
        /// </remarks>
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override ImageLayout BackgroundImageLayout
        {
            get { return base.BackgroundImageLayout; }
            set { base.BackgroundImageLayout = value; }
        }

        /// <summary>
        /// Gets or sets the minimum width between two day columns (in pixels).
        /// </summary>
        [DefaultValue(3)]
        [Category("Layout")]
        [Description("The minimum space in pixels left between each day of the week (columns).")]
        public int MinimumColumnGapWidth
        {
            get { return this.minimumColumnGapWidth; }
            set
            {
                if ((this.minimumColumnGapWidth != value) && (value >= 0))
                {
                    this.minimumColumnGapWidth = value;
                    this.RecalculateDimensions();
                    this.UpdateSize();
                }
            }
        }

        /// <summary>
        /// Gets or sets the height in pixels added between each week (row).
        /// </summary>
        [Category("Layout")]
        [Description("Height in pixels added between each week (rows).")]
        [DefaultValue(0)]
        public int RowGapHeight
        {
            get { return this.rowGapHeight; }
            set
            {
                if ((this.rowGapHeight != value) && (value >= 0))
                {
                    this.rowGapHeight = value;
                    this.RecalculateDimensions();
                    this.UpdateSize();
                }
            }
        }

        /// <summary>
        /// Gets or sets the CultureInfo used to generate the dates view (most notably day
        /// and month labels).
        /// </summary>
        [Description("The culture assigned to this calendar so that days and months labels can be localized.")]
        [Category("Appearance")]
        [TypeConverter(typeof(CultureInfoConverter))]
        public virtual CultureInfo CultureInfo
        {
            get { return (this.cultureInfo); }
            set
            {
                // Neutral cultures are rejected because DateTimeFormat is not usable for
                // formatting on them in .NET Framework.
                if ((value != null) && (this.cultureInfo != value) && (!value.IsNeutralCulture))
                {
                    this.cultureInfo = value;

                    // A new culture can have a narrower supported calendar range, so the limits
                    // are pulled inside it. This relies on the MinDate and MaxDate setters
                    // accepting the new absolute bounds.
                    if (this.MinDate < this.AbsoluteMinDate)
                        this.MinDate = this.AbsoluteMinDate;

                    if (this.MaxDate > this.AbsoluteMaxDate)
                        this.MaxDate = this.AbsoluteMaxDate;

                    this.RecalculateDimensions();
                    this.UpdateSize();
                    this.Refresh();
                }
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether a Today button is displayed.
        /// </summary>
        [Category("Appearance")]
        [Description("Value indicating if the Today button is visible or not.")]
        [DefaultValue(false)]
        public bool ShowTodayButton
        {
            get { return this.showTodayButton; }
            set
            {
                if (value != this.showTodayButton)
                {
                    this.showTodayButton = value;
                    this.RecalculateDimensions();
                    this.UpdateSize();
                }
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether a Clear button is displayed.
        /// </summary>
        [DefaultValue(false)]
        [Category("Appearance")]
        [Description("Value indicating if the Clear button is visible or not.")]
        public bool ShowClearButton
        {
            get { return this.showClearButton; }
            set
            {
                if (value != this.showClearButton)
                {
                    this.showClearButton = value;
                    this.RecalculateDimensions();
                    this.UpdateSize();
                }
            }
        }

        /// <summary>
        /// Gets or sets the text displayed on the Clear button when the ShowClearButton
        /// property is set to true.
        /// </summary>
        [Category("Appearance")]
        [DefaultValue("Clear")]
        [Description("The string displayed inside the Clear button when ShowClearLabel is set to true.")]
        public string ClearLabel
        {
            get { return this.clearLabel; }
            set
            {
                if (value != this.clearLabel)
                {
                    this.clearLabel = value;
                    this.RecalculateDimensions();
                    this.UpdateSize();
                }
            }
        }

        /// <summary>
        /// Gets or sets the text displayed on the Today button when the ShowTodayButton
        /// property is set to true.
        /// </summary>
        [DefaultValue("Today")]
        [Category("Appearance")]
        [Description("The string displayed inside the Today button when ShowTodayButton is set to true.")]
        public string TodayLabel
        {
            get { return this.todayLabel; }
            set
            {
                if (value != this.todayLabel)
                {
                    this.todayLabel = value;
                    this.RecalculateDimensions();
                    this.UpdateSize();
                }
            }
        }

        /// <summary>
        /// Gets or sets the color of the header.
        /// </summary>
        [Description("The color used to paint the background of the calendar's header.")]
        [DefaultValue(typeof(Color), "ActiveCaption")]
        [Category("Appearance")]
        public Color TitleBackColor
        {
            get { return this.titleBackColor; }
            set
            {
                if (this.titleBackColor != value)
                {
                    this.titleBackColor = value;
                    this.Refresh();
                }
            }
        }

        /// <summary>
        /// Gets or sets the color used to display text within the header.
        /// </summary>
        [Category("Appearance")]
        [DefaultValue(typeof(Color), "ActiveCaptionText")]
        [Description("The color used to display the month and year strings in the calendar's header.")]
        public Color TitleForeColor
        {
            get { return this.titleForeColor; }
            set
            {
                if (this.titleForeColor != value)
                {
                    this.titleForeColor = value;
                    this.Refresh();
                }
            }
        }

        /// <summary>
        /// Gets or sets the color used to display days of the previous and next months.
        /// </summary>
        [Category("Appearance")]
        [Description("The color used to display the day numbers (of the previous and next months).")]
        [DefaultValue(typeof(Color), "GrayText")]
        public Color TrailingForeColor
        {
            get { return this.trailingForeColor; }
            set
            {
                if (this.trailingForeColor != value)
                {
                    this.trailingForeColor = value;
                    this.Refresh();
                }
            }
        }

        /// <summary>
        /// Gets or sets the color used to display the day names.
        /// </summary>
        [DefaultValue(typeof(Color), "WindowText")]
        [Category("Appearance")]
        [Description("The color used to display the days of the week labels.")]
        public Color DayNamesForeColor
        {
            get { return this.dayNamesForeColor; }
            set
            {
                if (this.dayNamesForeColor != value)
                {
                    this.dayNamesForeColor = value;
                    this.Refresh();
                }
            }
        }

        /// <summary>
        /// Gets or sets the color used to highlight the selected date.
        /// </summary>
        [Description("The color used to paint the background of the selected date.")]
        [DefaultValue(typeof(Color), "Highlight")]
        [Category("Appearance")]
        public Color SelectedDateBackColor
        {
            get { return this.selectedDateBackColor; }
            set
            {
                if (this.selectedDateBackColor != value)
                {
                    this.selectedDateBackColor = value;
                    this.Refresh();
                }
            }
        }

        /// <summary>
        /// Gets or sets the color used to display the selected date.
        /// </summary>
        [Description("The color used to paint the text of the selected date.")]
        [Category("Appearance")]
        [DefaultValue(typeof(Color), "HighlightText")]
        public Color SelectedDateForeColor
        {
            get { return this.selectedDateForeColor; }
            set
            {
                if (this.selectedDateForeColor != value)
                {
                    this.selectedDateForeColor = value;
                    this.Refresh();
                }
            }
        }

        /// <summary>
        /// Gets or sets the color used to draw a rectangle around the Today's date.
        /// </summary>
        /// <remarks>
        /// Set this property to Color.Transparent to hide the rectangle.
        /// </remarks>
        [DefaultValue(typeof(Color), "Red")]
        [Category("Appearance")]
        [Description("The color used to paint the rectangle around the today date.")]
        public Color TodayRectColor
        {
            get { return this.todayRectColor; }
            set
            {
                if (this.todayRectColor != value)
                {
                    this.todayRectColor = value;
                    this.Refresh();
                }
            }
        }

        /// <summary>
        /// Gets or sets the class used to perform the painting of this calendar.
        /// </summary>
        /// <remarks>
        /// If you instanciate a control using the default constructor (instead
        /// using the factory method <see cref="MonthCalendarFactory.CreateCalendar"/>
        /// then this property will not be set and will have a default value.
        /// </remarks>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public CustomDrawManager DrawManager
        {
            set
            {
                this.drawManager = value;
                // The draw manager keeps a back-reference to this calendar. Assigning null throws
                // here.
                this.drawManager.Calendar = this;
                this.drawManager.NonClientAreaMustBeResized += new EventHandler(OnDrawManagerNonClientAreaMustBeResized);

                // SWP_DRAWFRAME makes Windows send WM_NCCALCSIZE again, so the new draw manager
                // can resize the non-client area.
                if (this.IsHandleCreated)
                    Win32Calls.SetWindowPos(
                        this.Handle, IntPtr.Zero, 0, 0, 0, 0,
                        Win32Calls.SWP.NOMOVE | Win32Calls.SWP.NOSIZE | Win32Calls.SWP.NOZORDER | Win32Calls.SWP.NOACTIVATE | Win32Calls.SWP.DRAWFRAME);

                this.Refresh();
            }
            get { return drawManager; }
        }

        private void OnDrawManagerNonClientAreaMustBeResized(object sender, EventArgs e)
        {
            this.UpdateSize();
        }

        /// <summary>
        /// Gets the where the mouse cursor is according to the calendar.
        /// </summary>
        /// <see cref="MouseClickArea"/>
        public MonthCalendar.HitTestInfo MouseOverArea
        {
            get
            {
                return this.mouseOverArea;
            }
            private set
            {
                if (this.mouseOverArea != value)
                {
                    this.mouseOverArea = value;
                    this.Invalidate();
                }
            }
        }

        /// <summary>
        /// Gets the place where the mouse was clicked while the left button is pressed.
        /// </summary>
        /// <see cref="MouseOverArea"/>
        public MonthCalendar.HitTestInfo MouseClickArea
        {
            get
            {
                return this.mouseClickArea;
            }
            private set
            {
                if (this.mouseClickArea != value)
                {
                    this.mouseClickArea = value;
                    this.Invalidate();
                }
            }
        }

        #endregion

        #region Methods

        #region Overriden methods

        protected override void OnHandleCreated(EventArgs e)
        {
            this.RecalculateDimensions();

            base.OnHandleCreated(e);
        }

        protected override void OnHandleDestroyed(EventArgs e)
        {
            base.OnHandleDestroyed(e);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing) {
                SystemEvents.UserPreferenceChanged -= new UserPreferenceChangedEventHandler(OnSystemEventsUserPreferenceChanged);

                this.drawManager.Dispose();
            }

            base.Dispose(disposing);
        }

        private void OnSystemEventsUserPreferenceChanged(object sender, UserPreferenceChangedEventArgs e)
        {
            if (e.Category == UserPreferenceCategory.VisualStyle)
            {
                ThemeRenderer.ResetState();
                RecreateHandle();
            }
        }

        private bool ShouldSerializeCultureInfo()
        {
            return !this.CultureInfo.Equals(System.Globalization.CultureInfo.CurrentCulture);
        }

        private bool ShouldSerializeBackColor()
        {
            return BackColor != SystemColors.Window;
        }

        private bool ShouldSerializeFlatBorder()
        {
            return this.BorderStyle != BorderStyle.FixedSingle;
        }

        /// <summary>
        /// Notifies the control that the displayed datetime will change.
        /// </summary>
        public void BeginUpdate()
        {
            // Redraw suppression is counted only while visible. EndUpdate applies the same check,
            // so changing visibility between the two calls can leave the count unbalanced.
            if (this.Visible)
            {
                if (this.updateCount == 0)
                    Win32Calls.SendMessage(this.Handle, Win32Calls.WM.SETREDRAW, IntPtr.Zero, IntPtr.Zero);

                this.updateCount++;
            }
        }
        private int updateCount = 0;

        /// <summary>
        /// Notifies the control datetimeinformation was changed.
        /// </summary>
        public void EndUpdate()
        {
            if (this.Visible && this.updateCount > 0)
            {
                this.updateCount--;

                if (this.updateCount == 0)
                {
                    // Re-enables redraw only when the outermost EndUpdate brings the count back to
                    // zero.
                    Win32Calls.SendMessage(this.Handle, Win32Calls.WM.SETREDRAW, (IntPtr)1, IntPtr.Zero);
                    this.Invalidate();
                }
            }
        }

        /// <summary>
        /// Recalculate rectangles based on size, border, header…
        /// </summary>
        private void RecalculateDimensions()
        {
            // Called from the base constructor path and property setters before DrawManager is
            // assigned. Without a manager there is no header height, so layout is skipped.
            if (this.drawManager == null)
                return;

            Graphics g = CreateGraphics();
            try
            {
                int headerHeight = this.drawManager.GetCalendarHeaderHeight();

                using (Font boldFont = new Font(this.Font, FontStyle.Bold))
                {
                    #region arrow rectangles

                    this.prevMonthRect = new Rectangle(
                        this.Padding.Left,
                        this.Padding.Top + (headerHeight - SystemInformation.HorizontalScrollBarHeight) / 2,
                        SystemInformation.HorizontalScrollBarArrowWidth,
                        SystemInformation.HorizontalScrollBarHeight);

                    // Calculate width of monthNameLabel using the longest month name in the calendar's culture.

                    int titleWidth = 0;
                    // The width of the longest month name keeps the header layout stable while
                    // navigating between months.
                    foreach (string monthName in this.cultureInfo.DateTimeFormat.MonthNames)
                    {
                        int width = Win32Calls.GetTextExtent(g, monthName, boldFont).Width;
                        if (titleWidth < width)
                            titleWidth = width;
                    }

                    int internalInnerSpacing = 5;
                    this.monthNameRect = new Rectangle(
                        this.prevMonthRect.Right + internalInnerSpacing,
                        this.Padding.Top + (headerHeight - this.Font.Height) / 2,
                        titleWidth + 1,
                        this.Font.Height);

                    this.nextMonthRect = new Rectangle(
                        this.monthNameRect.Right + internalInnerSpacing,
                        this.Padding.Top + (headerHeight - SystemInformation.HorizontalScrollBarHeight) / 2,
                        SystemInformation.HorizontalScrollBarArrowWidth,
                        SystemInformation.HorizontalScrollBarHeight);

                    this.prevYearRect = new Rectangle(
                        this.nextMonthRect.Right + internalInnerSpacing,
                        this.Padding.Top + (headerHeight - SystemInformation.HorizontalScrollBarHeight) / 2,
                        SystemInformation.HorizontalScrollBarArrowWidth,
                        SystemInformation.HorizontalScrollBarHeight);

                    this.yearRect = new Rectangle(
                        this.prevYearRect.Right + internalInnerSpacing,
                        this.Padding.Top + (headerHeight - this.Font.Height) / 2,
                        Win32Calls.GetTextExtent(g, new string('0', this.MaxDate.Year.ToString().Length), boldFont).Width,
                        this.Font.Height);

                    this.nextYearRect = new Rectangle(
                        this.yearRect.Right + internalInnerSpacing,
                        this.Padding.Top + (headerHeight - SystemInformation.HorizontalScrollBarHeight) / 2,
                        SystemInformation.HorizontalScrollBarArrowWidth,
                        SystemInformation.HorizontalScrollBarHeight);

                    this.headerRect = new Rectangle(0, this.Padding.Top, this.nextYearRect.Right + this.Padding.Right, headerHeight);

                    #endregion

                    #region row names rectangles

                    string[] dayNames = this.cultureInfo.DateTimeFormat.AbbreviatedDayNames;

                    // The enum hash code is the day index 0 to 6 (Sunday is 0). It rotates
                    // AbbreviatedDayNames so column 0 is the culture's first day of the week.
                    int firstDayOfWeek = this.cultureInfo.DateTimeFormat.FirstDayOfWeek.GetHashCode();

                    int maxNameWidth = 0;

                    int dayNameInnerSpacing = this.Padding.Left;
                    int sampleTextWidth = Win32Calls.GetTextExtent(g, "30", this.Font).Width; // Width of a sample day

                    for (int column = 0; column < 7; column++)
                    {
                        string dayName = dayNames[(column + firstDayOfWeek) % 7];
                        Size textSize = Win32Calls.GetTextExtent(g, dayName, this.Font);

                        int curNameWidth = Math.Max(textSize.Width, sampleTextWidth);
                        if (maxNameWidth < curNameWidth)
                            maxNameWidth = curNameWidth;
                    }

                    int columnGapWidth = this.MinimumColumnGapWidth;
                    // If the seven columns at the minimum gap are narrower than the header, the
                    // gap is widened to spread the columns across the header width. Integer
                    // division can leave up to 5 pixels unused.
                    if (maxNameWidth * 7 + 6 * columnGapWidth + this.Padding.Size.Width < this.headerRect.Width)
                        columnGapWidth = (this.headerRect.Width - maxNameWidth * 7 - this.Padding.Size.Width) / 6;

                    int overallWidth = 0;
                    for (int column = 0; column < 7; column++)
                    {
                        this.dayNameRects[column] = new Rectangle(dayNameInnerSpacing, this.headerRect.Bottom + this.Font.Height / 3, maxNameWidth, this.Font.Height);
                        overallWidth += this.dayNameRects[column].Width;
                        dayNameInnerSpacing += this.dayNameRects[column].Width + columnGapWidth;
                    }

                    overallWidth += 6 * columnGapWidth + 1;
                    overallWidth += this.Padding.Size.Width;

                    this.dayNamesRect = new Rectangle(0, this.headerRect.Bottom + this.Font.Height / 3, overallWidth, this.Font.Height);

                    #endregion

                    #region day rectangles

                    int currentTop = this.dayNamesRect.Bottom + this.Font.Height / 2 + this.RowGapHeight / 2;
                    for (int row = 0; row < 6; row++)
                    {
                        for (int column = 0; column < 7; column++)
                        {
                            this.dayRects[row, column] = new Rectangle(
                                this.dayNameRects[column].Left - columnGapWidth / 2,
                                currentTop - 1,
                                this.dayNameRects[column].Width + columnGapWidth,
                                this.Font.Height + 2);
                        }
                        currentTop += this.Font.Height + 2 + this.RowGapHeight;
                    }

                    // Whichever is narrower, the header or the day grid, is centred inside the
                    // wider one. headerRect only grows, so the control width is the maximum of
                    // both.
                    if (overallWidth > this.headerRect.Width)
                    {
                        int diff = (overallWidth - this.headerRect.Width) / 2;
                        this.headerRect.Width = overallWidth;

                        // Move selected items rectangles & arrows
                        this.prevMonthRect.Offset(diff, 0);
                        this.monthNameRect.Offset(diff, 0);
                        this.prevYearRect.Offset(diff, 0);
                        this.nextMonthRect.Offset(diff, 0);
                        this.yearRect.Offset(diff, 0);
                        this.nextYearRect.Offset(diff, 0);
                    }
                    else
                    {
                        int adjust = (this.headerRect.Width - overallWidth) / 2;  // less than calendar

                        this.dayNamesRect.Width = this.headerRect.Width;
                        for (int i = 0; i < 7; i++)
                            this.dayNameRects[i].Offset(adjust, 0);

                        for (int row = 0; row < 6; row++)
                            for (int column = 0; column < 7; column++)
                                this.dayRects[row, column].Offset(adjust, 0);
                    }

                    #endregion

                    #region calculate size rectangles

                    // Height of today and years rectangles:
                    int labelRectHeight = this.Font.Height + 4;

                    // Footer rectangle:
                    this.footerRect = new Rectangle(
                        0,
                        this.dayRects[5, 0].Bottom + this.FontHeight / 3,
                        this.headerRect.Width,
                        labelRectHeight);

                    if (this.ShowTodayButton)
                    {
                        // Today rectangle:
                        Size textSize = Win32Calls.GetTextExtent(g, this.TodayLabel, this.Font);
                        int todaysTextWidth = textSize.Width;
                        // The button width: the text width plus one font height of horizontal
                        // padding.
                        int todayButtonWidth = todaysTextWidth + this.Font.Height;

                        this.todayButtonRect = new Rectangle(
                            (this.headerRect.Width - todayButtonWidth) / 2,
                            this.dayRects[5, 0].Bottom + this.FontHeight / 3,
                            todayButtonWidth,
                            labelRectHeight);
                    }

                    if (this.ShowClearButton)
                    {
                        Size textSize = Win32Calls.GetTextExtent(g, this.ClearLabel, this.Font);
                        int clearTextWidth = textSize.Width;

                        int clearButtonWidth = clearTextWidth + this.Font.Height;
                        this.clearButtonRect = new Rectangle(
                            (this.headerRect.Width - clearButtonWidth) / 2,
                            this.dayRects[5, 0].Bottom + this.FontHeight / 3,
                            clearButtonWidth,
                            labelRectHeight);
                    }

                    // With both buttons shown they are placed side by side, separated by one font
                    // height, and centred together. This replaces the single-button X values
                    // computed above.
                    if (this.ShowTodayButton && this.ShowClearButton)
                    {
                        this.todayButtonRect.X = (this.headerRect.Width - (this.todayButtonRect.Width + this.clearButtonRect.Width + this.Font.Height)) / 2;
                        this.clearButtonRect.X = this.todayButtonRect.Right + this.Font.Height;
                    }

                    #endregion
                }
            }
            finally
            {
                if (g != null)
                    g.Dispose();
            }
        }

        private void HandlePaddingChanged(object sender, EventArgs e)
        {
            this.RecalculateDimensions();
            this.UpdateSize();
        }

        /// <summary>
        /// Get the correct size of the control based on its content.
        /// </summary>
        /// <returns>The size of the calendar based on the header height, days height,...</returns>
        protected virtual Size GetCalendarSize()
        {
            // Height follows the footer buttons when they are shown. Both buttons share the same
            // top, so either bottom gives the same height.
            if (this.ShowTodayButton)
                return new Size(this.headerRect.Width, this.todayButtonRect.Bottom + this.Padding.Bottom);
            else if (this.ShowClearButton)
                return new Size(this.headerRect.Width, this.clearButtonRect.Bottom + this.Padding.Bottom);
            else
                return new Size(this.headerRect.Width, this.dayRects[5, 0].Bottom + this.Padding.Bottom);
        }

        /// <summary>
        /// Utility method to calculate a dark shade of a base color
        /// </summary>
        /// <param name="h">Hue of base color</param>
        /// <param name="s">Saturation of base color</param>
        /// <param name="l">Lightness of base color</param>
        /// <returns>A dark shade of the base color</returns>
        private static Color calculateDarkShade(double h, double s, double l)
        {
            double dR, dG, dB, q, p;

            if (s == 0) {
                dR = l;
                dG = l;
                dB = l;
            } else {
                if (l <= 0.5) {
                    q = l * (1 + s);
                } else {
                    q = l + s - l * s;
                }

                p = 2 * l - q;

                dR = HuetoRGB(p, q, h + 1d/3d);
                dG = HuetoRGB(p, q, h);
                dB = HuetoRGB(p, q, h - 1d/3d);
            }

            return Color.FromArgb((int)Math.Round(dR * 255), (int)Math.Round(dG * 255), (int)Math.Round(dB * 255));
        }

        /// <summary>
        /// Utility method to calculate HSL from RGB
        /// </summary>
        /// <param name="colour">The color to convert</param>
        /// <param name="H">Output hue</param>
        /// <param name="s">Output saturation</param>
        /// <param name="l">Output lightness</param>
        private static void RGBtoHSL(Color colour, out double H, out double s, out double l)
        {
            double R = (double)colour.R / 255,
                G = (double)colour.G / 255,
                B = (double)colour.B / 255;

            double cMax = Math.Max(R, Math.Max(G, B));
            double cMin = Math.Min(R, Math.Min(G, B));

            l = (cMax + cMin) / 2;

            if (cMax == cMin) {
                s = 0;
                H = 0;
                return;
            }

            double delta = cMax - cMin;
            // Saturation
            if (l < 0.5) {
                s = delta / (cMax + cMin);
            } else {
                s = delta / (2 - cMax - cMin);
            }

            // Hue
            if (R == cMax) {
                H = (G - B) / delta;
            } else if (G == cMax) {
                H = 2 + ((B - R) / delta);
            } else {
                H = 4 + ((R - G) / delta);
            }

            H = H / 6d;
            if (H < 0)
                H = H + 1;
        }

        private static double HuetoRGB(double v1, double v2, double vH)
        {
            if (vH < 0)
                vH = vH + 1;

            if (vH > 1)
                vH = vH - 1;

            if (6d * vH < 1)
                return v1 + (v2 - v1) * vH * 6d;
            else if (2d * vH < 1)
                return v2;
            else if (3d * vH < 2)
                return v1 + (v2 - v1) * (2.0/3.0 - vH) * 6d;
            else
                return v1;
        }

        /// <summary>
        /// Called when the control needs painting.
        /// </summary>
        /// <param name="pe"></param>
        protected override void OnPaint(PaintEventArgs pe)
        {
            if (this.drawManager == null)
                return;

            // *********************
            // * Background
            // *********************

            this.drawManager.DrawCalendarControlBackground(pe.Graphics, this.MirrorRectangle(this.ClientRectangle));

            // *********************
            // * Header background
            // *********************

            this.drawManager.DrawCalendarHeaderBackground(pe.Graphics, this.MirrorRectangle(this.headerRect));

            // *********************
            // * Header content
            // *********************

            // Arrows for year and month left decrement

            this.drawManager.DrawCalendarLeftNavButton(
                pe.Graphics,
                this.MirrorRectangle(this.prevMonthRect),
                (this.mouseClickArea.Hitarea == MonthCalendar.HitArea.PrevMonthButton),
                (this.mouseOverArea.Hitarea == MonthCalendar.HitArea.PrevMonthButton));

            DateTime d = this.Date != null ? this.Date.Value : DateTime.Today;
            Font boldFont = this.drawManager.GetCalendarHeaderFont();
            try
            {
                // Month label

                Rectangle r = this.MirrorRectangle(this.monthNameRect);
                int res = Win32Calls.DrawText(
                    pe.Graphics,
                    d.ToString("MMMM", this.cultureInfo),
                    ref r,
                    boldFont,
                    this.drawManager.GetCalendarTitleForeColor(),
                   (int)Win32Calls.DT.SINGLELINE | (int)Win32Calls.DT.VCENTER | (int)Win32Calls.DT.CENTER | (this.RightToLeft == RightToLeft.Yes ? (int)Win32Calls.DT.RTLREADING | (int)Win32Calls.DT.RIGHT : 0));

                // Arrows for year and month right increment

                this.drawManager.DrawCalendarRightNavButton(pe.Graphics, this.MirrorRectangle(this.nextMonthRect),
                       (this.mouseClickArea.Hitarea == MonthCalendar.HitArea.NextMonthButton),
                       (this.mouseOverArea.Hitarea == MonthCalendar.HitArea.NextMonthButton));

                this.drawManager.DrawCalendarLeftNavButton(pe.Graphics, this.MirrorRectangle(this.prevYearRect),
                     (this.mouseClickArea.Hitarea == MonthCalendar.HitArea.PrevYearButton),
                     (this.mouseOverArea.Hitarea == MonthCalendar.HitArea.PrevYearButton));

                // Year label

                r = this.MirrorRectangle(this.yearRect);
                res = Win32Calls.DrawText(
                    pe.Graphics,
                    d.Year.ToString(),
                    ref r,
                    boldFont,
                    this.drawManager.GetCalendarTitleForeColor(),
                    (int)Win32Calls.DT.SINGLELINE | (int)Win32Calls.DT.VCENTER | (int)Win32Calls.DT.CENTER | (this.RightToLeft == RightToLeft.Yes ? (int)Win32Calls.DT.RTLREADING | (int)Win32Calls.DT.RIGHT : 0));
            }
            finally
            {
                if (boldFont != null)
                    boldFont.Dispose();
            }
            // Arrows for year and month right increment

            this.drawManager.DrawCalendarRightNavButton(pe.Graphics, this.MirrorRectangle(this.nextYearRect),
                   (this.mouseClickArea.Hitarea == MonthCalendar.HitArea.NextYearButton),
                   (this.mouseOverArea.Hitarea == MonthCalendar.HitArea.NextYearButton));

            // Days of the week

            Rectangle dayNamesBounds = new Rectangle(
                    this.dayNameRects[0].Left,
                    this.dayNameRects[0].Top,
                    this.dayNameRects[6].Right - this.dayNameRects[0].Left,
                    this.dayNameRects[0].Height);

            this.drawManager.DrawCalendarDayNamesBackground(pe.Graphics, this.MirrorRectangle(this.dayNamesRect), this.MirrorRectangle(dayNamesBounds));

            int firstDayOfWeek = this.cultureInfo.DateTimeFormat.FirstDayOfWeek.GetHashCode();
            string[] dayNames = this.cultureInfo.DateTimeFormat.AbbreviatedDayNames;

            for (int dayIndex = 0; dayIndex < 7; dayIndex++)
            {
                string dayName = dayNames[(dayIndex + firstDayOfWeek) % 7];
                Rectangle r = this.MirrorRectangle(this.dayNameRects[dayIndex]);
                this.drawManager.DrawCalendarDayName(pe.Graphics, dayName, r);
            }

            // Precalculate the trailing days color based on the selected day back color
            double h, s, l;
            // The computed shade is discarded, so this line has no effect on drawing.
            RGBtoHSL(SystemColors.Highlight, out h, out s, out l); calculateDarkShade(h, s, l + (2d * (1d - l) / 3d));
            DateTime firstDayOfMonth = new DateTime(d.Year, d.Month, 1);

            //-----------------------------
            // Draw a day cell
            //-----------------------------

            int startOffset = firstDayOfMonth.DayOfWeek.GetHashCode() - this.cultureInfo.DateTimeFormat.FirstDayOfWeek.GetHashCode();

            if (startOffset < 0)
                startOffset += 7;

            // Uses 7 instead of 0 so at least one full row of previous-month days is always shown.
            // HitTest repeats the same rule, and the two must stay in step or clicks map to the
            // wrong day.
            int maxStartOffsetDays = startOffset == 0 ? 7 : startOffset;

            int row = 0;
            int column = 0;
            DateTime today = DateTime.Today;

            // days from the previous month

            try
            {
                // Draws the leading days of the previous month in row 0. When the month starts on
                // the first day of the week, startOffset is 0 and a full row of 7 previous-month
                // days is shown, so the month always starts on row 1 at the earliest. Example:
                // month starts Wednesday, week starts Sunday, giving startOffset 3, so columns 0
                // to 2 get the last three days of the previous month.
                for (var tmpDate = firstDayOfMonth.AddDays(-maxStartOffsetDays); column < maxStartOffsetDays; tmpDate = tmpDate.AddDays(1), column++)
                    this.drawManager.DrawCalendarDayNumber(
                        pe.Graphics,
                        this.MirrorRectangle(this.dayRects[0, column]),
                        tmpDate,
                        (this.mouseOverArea.Row == 0 && this.mouseOverArea.Column == column),
                        false,
                        today.Equals(tmpDate));
            }
            catch
            {
                // Out of the supported date range
                column = maxStartOffsetDays;
            }

            // days of the month

            if (column == 7)
            {		// No more place on the line
                column = 0;
                row++;
            }

            DateTime lastDayOfMonth = new DateTime(d.Year, d.Month, DateTime.DaysInMonth(d.Year, d.Month));

            DateTime? selectedDate = null;
            if (this.Date != null)
            {
               // Strips the time of day so the comparison with each cell's midnight DateTime
               // matches.
               System.DateTime ? hour = this.Date;
              selectedDate = new DateTime(hour.Value.Year, this.Date.Value.Month, this.Date.Value.Day);
            }

            for (var day = 1; day <= lastDayOfMonth.Day; day++)
            {
                DateTime D = new DateTime(d.Year, d.Month, day);

                this.drawManager.DrawCalendarDayNumber(
                    pe.Graphics,
                    this.MirrorRectangle(this.dayRects[row, column]),
                    D,
                    this.mouseOverArea.Row == row && this.mouseOverArea.Column == column,
                    this.Date != null && D.Equals(selectedDate),
                    today.Equals(D));

                // Advances the column modulo 7 and wraps to the next row when the column returns
                // to 0.
                if ((column = (column + 1) % 7) == 0) row++;
            }

            // days of the following month

            try
            {
                int count = 1;
                // The grid has 42 cells (6 rows of 7). Row and column are already past the last
                // day of the month here, so this loop fills the remaining cells. The catch below
                // ends the fill quietly if AddDays leaves the DateTime range.
                for (var tmpDate = lastDayOfMonth.AddDays(1); count <= 42 - (row * 7 + column); tmpDate = tmpDate.AddDays(1), count++)
                {
                    this.drawManager.DrawCalendarDayNumber(
                        pe.Graphics,
                        this.MirrorRectangle(this.dayRects[row, column]),
                        tmpDate,
                        (this.mouseOverArea.Row == row && this.mouseOverArea.Column == column),
                        false,
                        today.Equals(tmpDate));

                    if ((column = (column + 1) % 7) == 0) row++;
                }
            }
            catch
            {
                // Out of the supported date range
            }

            // Render a focus rectangle ?

            if (this.mouseClickArea.Hitarea == MonthCalendar.HitArea.DayNumber)
                this.drawManager.DrawCalendarFocusOnClickedDayNumber(pe.Graphics, this.MirrorRectangle(this.dayRects[mouseClickArea.Row, this.mouseClickArea.Column]), this.mouseClickArea.DateTime);

            // Draw the footer

            this.drawManager.DrawCalendarFooterBackground(
                pe.Graphics,
                this.footerRect);

            // Today and Clear buttons
            if (this.ShowTodayButton)
                this.drawManager.DrawCalendarButton(
                    pe.Graphics,
                    this.MirrorRectangle(this.todayButtonRect),
                    this.TodayLabel,
                    (this.mouseClickArea.Hitarea == MonthCalendar.HitArea.TodayButton),
                    (this.mouseOverArea.Hitarea == MonthCalendar.HitArea.TodayButton));

            if (this.ShowClearButton)
                this.drawManager.DrawCalendarButton(
                    pe.Graphics,
                    this.MirrorRectangle(this.clearButtonRect),
                    this.ClearLabel,
                    (this.mouseClickArea.Hitarea == MonthCalendar.HitArea.ClearButton),
                    (this.mouseOverArea.Hitarea == MonthCalendar.HitArea.ClearButton));
        }

        /// <summary>
        /// Check what is under a given point.
        /// </summary>
        /// <param name="point">A point</param>
        /// <returns>The result of the test</returns>
        /// <remarks>
        /// Use the <see cref="MonthCalendar.HitTestInfo.Hitarea"/> property to
        /// know which part of the control you've clicked on, and if that part is
        /// a date of a date range, use <see cref="MonthCalendar.HitTestInfo.DateTime"/>
        /// to get the corresponding date.
        /// </remarks>
        public MonthCalendar.HitTestInfo HitTest(Point point)
        {
            return this.HitTest(point.X, point.Y);
        }

        /// <summary>
        /// Check what is under a given point.
        /// </summary>
        /// <param name="x">Horizontal coordinate</param>
        /// <param name="y">Vertical coordinate</param>
        /// <returns>The result of the test</returns>
        /// <remarks>
        /// Use the <see cref="MonthCalendar.HitTestInfo.Hitarea"/> property to
        /// know which part of the control you've clicked on, and if that part is
        /// a date of a date range, use <see cref="MonthCalendar.HitTestInfo.DateTime"/>
        /// to get the corresponding date.
        /// </remarks>
        public MonthCalendar.HitTestInfo HitTest(int x, int y)
        {
            // Previous month arrow
            if (MirrorRectangle(this.prevMonthRect).Contains(x, y))
                return new MonthCalendar.HitTestInfo(MonthCalendar.HitArea.PrevMonthButton);

            // Next month arrow
            if (MirrorRectangle(this.nextMonthRect).Contains(x, y))
                return new MonthCalendar.HitTestInfo(MonthCalendar.HitArea.NextMonthButton);

            // Previous year arrow
            if (MirrorRectangle(this.prevYearRect).Contains(x, y))
                return new MonthCalendar.HitTestInfo(MonthCalendar.HitArea.PrevYearButton);

            // Next year arrow
            if (MirrorRectangle(this.nextYearRect).Contains(x, y))
                return new MonthCalendar.HitTestInfo(MonthCalendar.HitArea.NextYearButton);

            // Month name
            if (MirrorRectangle(this.monthNameRect).Contains(x, y))
                return new MonthCalendar.HitTestInfo(MonthCalendar.HitArea.MonthName);

            // Year value
            if (MirrorRectangle(this.yearRect).Contains(x, y))
                return new MonthCalendar.HitTestInfo(MonthCalendar.HitArea.Year);

            // Today button
            if (this.ShowTodayButton && MirrorRectangle(this.todayButtonRect).Contains(x, y))
                return new MonthCalendar.HitTestInfo(MonthCalendar.HitArea.TodayButton);

            // Clear button
            if (this.ShowClearButton && MirrorRectangle(this.clearButtonRect).Contains(x, y))
                return new MonthCalendar.HitTestInfo(MonthCalendar.HitArea.ClearButton);

            // Date cell
            DateTime d = this.Date != null ? this.Date.Value : DateTime.Today;

            for (int row = 0; row < 6; row++)
                for (int column = 0; column < 7; column++)
                {
                    if (!MirrorRectangle(this.dayRects[row, column]).Contains(x, y)) continue;

                    // date must be normalized according to the width of the current month

                    int startOffset = new DateTime(d.Year, d.Month, 1).DayOfWeek.GetHashCode() - this.cultureInfo.DateTimeFormat.FirstDayOfWeek.GetHashCode();

                    if (startOffset < 0)
                        startOffset += 7;

                    int maxStartOffsetDays = startOffset == 0 ? 7 : startOffset;

                    // The number of grid cells between cell 0 and the current date d. Example:
                    // maxStartOffsetDays 3 and d the 10th gives 12, so cell 12 (row 1, column 5)
                    // is d and every other cell is offset from it.
                    int nbDaysBefore = maxStartOffsetDays + d.Day - 1;
                    int dayNumberGrid = (row * 7) + column;
                    try
                    {
                        // AddDays throws outside the DateTime range. That cell then reports
                        // nothing, and the loop falls through to Nowhere.
                        DateTime dt = d.AddDays(dayNumberGrid - nbDaysBefore);
                        return new MonthCalendar.HitTestInfo(row, column, dt); // Get result
                    }
                    catch
                    {
                        // No date range is accepted in the MonthCalendar
                    }
                }
            return new MonthCalendar.HitTestInfo(MonthCalendar.HitArea.Nowhere);
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            MonthCalendar.HitTestInfo hti = this.HitTest(e.Location);

            this.MouseOverArea = hti;

            // While a navigation arrow is held, moving off it pauses auto-repeat and moving back
            // on resumes it.
            if ((this.mouseClickArea.Hitarea == MonthCalendar.HitArea.PrevMonthButton) ||
                (this.mouseClickArea.Hitarea == MonthCalendar.HitArea.NextMonthButton) ||
                (this.mouseClickArea.Hitarea == MonthCalendar.HitArea.PrevYearButton) ||
                (this.mouseClickArea.Hitarea == MonthCalendar.HitArea.NextYearButton))
            {
                if (hti.Hitarea == this.mouseClickArea.Hitarea)
                    this.StartTimer();
                else
                    this.StopTimer();
            }

            base.OnMouseMove(e);
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            if (this.Enabled)
            {
                // Get focus

                this.Focus();

                MonthCalendar.HitTestInfo result = this.HitTest(e.Location);

                // Mouse state

                this.MouseClickArea = result;
                this.Capture = true;

                // Start timer

                if ((this.MouseClickArea.Hitarea == MonthCalendar.HitArea.PrevMonthButton) ||
                    (this.MouseClickArea.Hitarea == MonthCalendar.HitArea.PrevYearButton) ||
                    (this.MouseClickArea.Hitarea == MonthCalendar.HitArea.NextMonthButton) ||
                    (this.MouseClickArea.Hitarea == MonthCalendar.HitArea.NextYearButton))
                {
                    bool start = true;

                    DateTime d = this.Date != null ? this.Date.Value : DateTime.Today;
                    DateTime firstDayOfMonth = new DateTime(d.Year, d.Month, 1);
                    DateTime lastDayOfMonth = new DateTime(d.Year, d.Month, DateTime.DaysInMonth(d.Year, d.Month));

                    if ((this.MouseClickArea.Hitarea == MonthCalendar.HitArea.PrevMonthButton) || (this.MouseClickArea.Hitarea == MonthCalendar.HitArea.PrevYearButton))
                    {
                        // check if we are already at the minimum date
                        if (this.MinDate >= firstDayOfMonth)
                            start = false;
                    }
                    else if ((this.MouseClickArea.Hitarea == MonthCalendar.HitArea.NextMonthButton) || (this.MouseClickArea.Hitarea == MonthCalendar.HitArea.NextYearButton))
                    {
                        // check if we are already at the maximum date
                        if (this.MaxDate <= lastDayOfMonth)
                            start = false;
                    }

                    if (start)
                    {
                        this.Navigate();
                        this.StartTimer();
                    }
                }
            }

            base.OnMouseDown(e);
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            // Stop timer

            this.StopTimer();

            this.Capture = false;

            HitTestInfo result = this.HitTest(e.Location);

            // An action fires only if the button is released over the same area where it was
            // pressed. For day cells it also needs the same cell and a date within
            // MinDate..MaxDate.
            if (result.Hitarea == this.MouseClickArea.Hitarea)
            {
                if (this.MouseClickArea.Hitarea == MonthCalendar.HitArea.DayNumber)
                {
                    // If the date is a day we need to be on the same day as we were when we clicked

                    if ((result.Row == this.MouseClickArea.Row) &&
                        (result.Column == this.MouseClickArea.Column) &&
                        (result.DateTime >= this.MinDate) &&
                        (result.DateTime <= this.MaxDate))
                    {

                        // Update calendar's date

                        this.Date = result.DateTime;
                    }
                }
                else if (this.MouseClickArea.Hitarea == MonthCalendar.HitArea.TodayButton)
                {
                    if (this.IsTodayEnabled)
                    {
                        // Update calendar's date and include its current time

                        this.Date = this.Value == null ? DateTime.Today : (DateTime.Today + this.Date.Value.TimeOfDay);

                        // fire event

                        this.OnTodayButtonClicked();
                    }
                }
                else if (this.MouseClickArea.Hitarea == MonthCalendar.HitArea.ClearButton)
                {
                    this.Date = null;

                    // fire event

                    this.OnClearButtonClicked();
                }
            }

            base.OnMouseUp(e);

            // Cleared after base.OnMouseUp, so MouseUp handlers still see the pressed area.
            this.MouseClickArea = new MonthCalendar.HitTestInfo(MonthCalendar.HitArea.Nowhere);
        }

        protected override void OnMouseLeave(EventArgs e)
        {
            this.MouseOverArea = new MonthCalendar.HitTestInfo(MonthCalendar.HitArea.Nowhere);

            base.OnMouseLeave(e);
        }


        private bool ShouldSerializeMinDate()
        {
            return this.MinDate != System.Windows.Forms.DateTimePicker.MinimumDateTime;
        }

        private bool ShouldSerializeMaxDate()
        {
            return this.MaxDate != System.Windows.Forms.DateTimePicker.MaximumDateTime;
        }

        private bool ShouldSerializeValue()
        {
            // A null date is serialized explicitly because the constructor default is today, not
            // null.
            if (this.date == null)
                return true;

            return !this.date.Equals(DateTime.Today);
        }
        #endregion

        #region Events

        /// <summary>
        /// Raises the ValueChanged event.
        /// </summary>
        protected virtual void OnValueChanged()
        {
            if (this.valueChangedHandler != null)
                this.valueChangedHandler(this, EventArgs.Empty);
        }

        protected virtual void OnValueChanging(object sender, ValueChangingEventArgs e)
        {
            if (this.valueChangingHandler != null)
                this.valueChangingHandler(sender, e);
        }

        protected virtual void OnClearButtonClicked()
        {
            if (this.clearButtonClickedHandler != null)
                this.clearButtonClickedHandler(this, EventArgs.Empty);
        }

        protected virtual void OnTodayButtonClicked()
        {
            if (this.todayButtonClickedHandler != null)
                this.todayButtonClickedHandler(this, EventArgs.Empty);
        }

        #endregion

        protected override void OnFontChanged(EventArgs e)
        {
            this.RecalculateDimensions();
            this.UpdateSize();

            base.OnFontChanged(e);
        }

        private void UpdateSize()
        {
            // Control size is the content size plus the draw manager's non-client border, because
            // WM_NCCALCSIZE shrinks the client area by that amount.
            Size borderSize = this.drawManager.ControlBorderSize.Size;

            this.Size = this.GetCalendarSize() + borderSize;
            Win32Calls.SetWindowPos(
                this.Handle, IntPtr.Zero, 0, 0, 0, 0,
                Win32Calls.SWP.NOMOVE | Win32Calls.SWP.NOSIZE | Win32Calls.SWP.NOZORDER | Win32Calls.SWP.NOACTIVATE | Win32Calls.SWP.DRAWFRAME);

            this.Invalidate();
        }

        protected override void WndProc(ref Message m)
        {
            if (m.Msg == 0x85 /*WM_NCPAINT*/ )		// Non-client area repaint
            {
                #region Non client area drawing
                // DC for the whole window area (borders, nonclient area, and client area) to update
                IntPtr hdc = Win32Calls.GetWindowDC(m.HWnd);
                if (hdc == IntPtr.Zero) { base.WndProc(ref m); return; } // no window DC without user32 (Mono)
                // The window DC covers the whole window, including borders, so drawing uses
                // window-relative coordinates starting at 0,0.
                Graphics g = Graphics.FromHdc(hdc);

                // Get window entire area
                Win32Calls.RECT rc = new Win32Calls.RECT();
                int result = Win32Calls.GetWindowRect(m.HWnd, ref rc);
                Rectangle windowRectangle = new Rectangle(0, 0, rc.Right - rc.Left, rc.Bottom - rc.Top);

                // Now, set the whole area as clipping rectangle
                Rectangle clipRect = windowRectangle;
                g.SetClip(clipRect);

                // Exclude client area, delaying repaint until WM_PAINT message - tricky
                int sidePadding = (windowRectangle.Width - this.ClientRectangle.Width) / 2;
                clipRect.Inflate(-sidePadding, -sidePadding);
                g.SetClip(clipRect, System.Drawing.Drawing2D.CombineMode.Exclude);

                // Render the control non client area
                bool metricsNeedRefresh =
                   this.drawManager.DrawNonClientArea(this, g, windowRectangle);

                g.ResetClip();
                int dcState = Win32Calls.ReleaseDC(m.HWnd, hdc);

                g.Dispose();

                // When the draw manager reports that the metrics changed, base WM_NCPAINT handling
                // is skipped.
                if (metricsNeedRefresh)
                    return;
                #endregion
            }
            else if (m.Msg == 0x83 /*WM_NCCALCSIZE*/ )
            {
                #region Non client area size
                Win32Calls.NCCALCSIZE_PARAMS ncSize = new Win32Calls.NCCALCSIZE_PARAMS();
                if (m.WParam != IntPtr.Zero)
                    ncSize = (Win32Calls.NCCALCSIZE_PARAMS)Marshal.PtrToStructure(m.LParam, typeof(Win32Calls.NCCALCSIZE_PARAMS));
                else
                    ncSize.rgrc0 = (Win32Calls.RECT)Marshal.PtrToStructure(m.LParam, typeof(Win32Calls.RECT));
                Rectangle proposed = new Rectangle(ncSize.rgrc0.Left, ncSize.rgrc0.Top,
                    ncSize.rgrc0.Right - ncSize.rgrc0.Left, ncSize.rgrc0.Bottom - ncSize.rgrc0.Top);
                // The draw manager shrinks the proposed client rectangle by its border. The result
                // is written back into the native structure.
                this.drawManager.NcCalcSize(ref proposed);

                ncSize.rgrc0.Left = proposed.X;
                ncSize.rgrc0.Right = proposed.X + proposed.Width;
                ncSize.rgrc0.Top = proposed.Y;
                ncSize.rgrc0.Bottom = proposed.Y + proposed.Height;

                if (m.WParam != IntPtr.Zero)
                    Marshal.StructureToPtr(ncSize, m.LParam, false);
                else
                    Marshal.StructureToPtr(ncSize.rgrc0, m.LParam, false);
                #endregion
            }

            base.WndProc(ref m);
        }

        protected override bool IsInputKey(Keys keyData)
        {
            switch (keyData)
            {
                case Keys.Next:
                case Keys.Prior:
                case Keys.End:
                case Keys.Home:
                case Keys.Left:
                case Keys.Up:
                case Keys.Right:
                case Keys.Down:
                    return true;
                default:
                    // Tab with any modifier is treated as an input key, so it reaches OnKeyDown
                    // instead of moving the focus.
                    if ((keyData & Keys.KeyCode) == Keys.Tab)
                        return true;
                    return base.IsInputKey(keyData);
            }
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            DateTime d = this.Date != null ? this.Date.Value : DateTime.Today;

            // Up or left goes backward in date.

            if (e.KeyCode == Keys.Left || e.KeyCode == Keys.Up || e.KeyCode == Keys.Prior || e.KeyCode == Keys.Home)
            {
                try
                {
                    // Nothing to do if we are already at the minimum date

                    if ((this.Date != null) && (this.Date == this.MinDate))
                        return;

                    if (e.KeyCode == Keys.Left)
                        this.Date = d.AddDays(-1);
                    else if (e.KeyCode == Keys.Up)
                        this.Date = d.AddDays(-7);
                    else if (e.KeyCode == Keys.Prior)
                    {
                        if (e.Modifiers == Keys.Control)
                            this.Date = d.AddYears(-1);
                        else
                            this.Date = d.AddMonths(-1);
                    }
                    else if (e.KeyCode == Keys.Home)
                        this.Date = d.AddDays(-d.Day + 1);
                }
                catch (ArgumentOutOfRangeException)
                {
                    // Happens when the date goes out of the supported range
                    this.Date = this.MinDate;
                }
            }

            // Right or down goes forward in date.

            else if (e.KeyCode == Keys.Right || e.KeyCode == Keys.Down || e.KeyCode == Keys.Next || e.KeyCode == Keys.End)
            {
                try
                {
                    // Nothing to do if we are already at the maximum date

                    if ((this.Date != null) && (this.Date == this.MaxDate))
                        return;

                    if (e.KeyCode == Keys.Right)
                        this.Date = d.AddDays(1);
                    else if (e.KeyCode == Keys.Down)
                        this.Date = d.AddDays(7);
                    else if (e.KeyCode == Keys.Next)
                    {
                        if (e.Modifiers == Keys.Control)
                            this.Date = d.AddYears(1);
                        else
                            this.Date = d.AddMonths(1);
                    }
                    else if (e.KeyCode == Keys.End)
                        this.Date = d.AddDays(DateTime.DaysInMonth(d.Year, d.Month) - d.Day);
                }
                catch (ArgumentOutOfRangeException)
                {
                    // Happens when the date goes out of the supported range
                    this.Date = this.MaxDate;
                }
            }

            base.OnKeyDown(e);
        }

        private void Navigate()
        {
            DateTime d = this.Value != null ? (DateTime)this.Value : DateTime.Today;

            if ((this.MouseClickArea.Hitarea == MonthCalendar.HitArea.PrevMonthButton) || (this.MouseClickArea.Hitarea == MonthCalendar.HitArea.PrevYearButton))
            {
                try
                {
                    // Nothing to do if we are already at the minimum date

                    if ((this.Date != null) && (this.Date == this.MinDate))
                        return;

                    if (this.MouseClickArea.Hitarea == MonthCalendar.HitArea.PrevMonthButton)
                        this.Date = d.AddMonths(-1);
                    else if (this.MouseClickArea.Hitarea == MonthCalendar.HitArea.PrevYearButton)
                        this.Date = d.AddYears(-(int)yearStep);
                }
                catch (ArgumentOutOfRangeException)
                {
                    // Happens when the date goes out of the supported range
                    this.Date = this.MinDate;
                }
            }
            else if ((this.MouseClickArea.Hitarea == MonthCalendar.HitArea.NextMonthButton) || (this.MouseClickArea.Hitarea == MonthCalendar.HitArea.NextYearButton))
            {
                try
                {
                    // Nothing to do if we are already at the maximum date

                    if ((this.Date != null) && (this.Date == this.MaxDate))
                        return;

                    if (this.MouseClickArea.Hitarea == MonthCalendar.HitArea.NextMonthButton)
                        this.Date = d.AddMonths(1);
                    else if (this.MouseClickArea.Hitarea == MonthCalendar.HitArea.NextYearButton)
                        this.Date = d.AddYears((int)yearStep);
                }
                catch (ArgumentOutOfRangeException)
                {
                    // Happens when the date goes out of the supported range
                    this.Date = this.MaxDate;
                }
            }

            return;
        }

        private void StartTimer()
        {
            if (this.navigationTimer == null)
            {
                this.navigationTimer = new Timer();
                this.navigationTimer.Tick += new EventHandler(OnNavigationTimerTick);
                // Starts at 500 ms. Each tick multiplies by 0.7 with integer truncation (500, 350,
                // 245, 171, ...) until it drops below 1. After that the interval stays 1 ms and
                // yearStep grows by 1% per tick.
                this.timerInterval = 500;
                this.navigationTimer.Interval = this.timerInterval;
                this.yearStep = 1;
                this.navigationTimer.Start();
            }
        }

        private void StopTimer()
        {
            if (this.navigationTimer != null)
            {
                this.navigationTimer.Stop();
                this.navigationTimer.Dispose();
                this.navigationTimer = null;
                this.yearStep = 1;
            }
        }

        private void OnNavigationTimerTick(object sender, EventArgs e)
        {
            // while pressing
            if (this.Capture)
            {
                // Do the MonthYear navigation

                this.Navigate();

                if (this.navigationTimer != null)
                {
                    // reduce timer interval until a minimum of 1 then accellerate navigation step
                    this.timerInterval = this.timerInterval * 7;
                    this.timerInterval = this.timerInterval / 10;
                    if (this.timerInterval < 1)
                    {
                        this.timerInterval = 1;
                        this.yearStep = this.yearStep * 1.01;
                    }

                    this.navigationTimer.Interval = this.timerInterval;
                }
            }
        }

        /// <summary>
        /// Rectangle coordinates can be introduced only in left-to-right schema.
        /// This methods use CalenadrControl.RightToLeft and change rc coordinates
        /// accordingly to reflect the correct rectangle.
        /// It assumes top and height does not change.
        /// </summary>
        private Rectangle MirrorRectangle(Rectangle rect)
        {
            return MirrorRectangle(rect.Left, rect.Top, rect.Width, rect.Height);
        }

        private Rectangle MirrorRectangle(int x, int y, int width, int height)
        {
            if (this.RightToLeft == RightToLeft.No)
                return new Rectangle(x, y, width, height);
            else
                return new Rectangle(this.ClientSize.Width - (x + width), y, width, height);
        }
        #endregion

        #region HitTestInfo class

        /// <summary>
        /// Represents a point in a calendar control with extra information for
        /// date ranges.
        /// </summary>
        /// <remarks>
        /// This class is intended to be used to manage click and mouse over effects
        /// when your calendar button should lose its focus after clicking.
        /// </remarks>
        public class HitTestInfo
        {
            private MonthCalendar.HitArea hitArea;
            private int row;
            private int column;
            private DateTime dateTime;

            // Constructor for non-date results
            public HitTestInfo(MonthCalendar.HitArea hitArea)
            {
                this.hitArea = hitArea;
                // Row and column are -1 for non-cell areas, so they never match a real grid cell
                // in the hover checks.
                this.row = -1;
                this.column = -1;
            }

            // Constructor for date results
            public HitTestInfo(int row, int col, DateTime dt)
            {
                this.hitArea = MonthCalendar.HitArea.DayNumber;
                this.row = row;
                this.column = col;

                this.dateTime = dt;
            }

            /// <summary>
            /// Gets a value indicating the part of the control at a specificied point.
            /// </summary>
            public MonthCalendar.HitArea Hitarea
            {
                get
                {
                    return hitArea;
                }
            }

            /// <summary>
            /// Gets grid row number at a specific point.
            /// </summary>
            public int Row
            {
                get
                {
                    return row;
                }
            }

            /// <summary>
            /// Gets the grid column at a specific point.
            /// </summary>
            public int Column
            {
                get
                {
                    return column;
                }
            }

            /// <summary>
            /// Gets Date/UtcDateTime information at a specific point.
            /// </summary>
            public DateTime DateTime
            {
                get
                {
                    return dateTime;
                }
            }
        }

        #endregion

        #region HitArea enum

        /// <summary>
        /// Known parts of a calendar control relavant for click & over.
        /// </summary>
        public enum HitArea
        {
            Nowhere,
            PrevMonthButton,
            NextMonthButton,
            PrevYearButton,
            NextYearButton,
            MonthName,
            Year,
            ClearButton,
            TodayButton,
            DayNumber,
        }

        #endregion
    }
}
