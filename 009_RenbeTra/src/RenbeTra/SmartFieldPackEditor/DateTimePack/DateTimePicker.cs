/*
 * Masked date editor control built on FieldPackEditor. A single DateTimeFieldPack holds the value,
 * range, display format and null text, and most properties here delegate to it. An optional
 * checkbox field pack can be inserted next to it. In Nullify mode, checking the box restores the
 * previous date and unchecking it clears the value. The Value setter normalizes input,
 * range-checks it and keeps checkbox state in step, using a reentrancy flag because the Checked
 * and Value setters assign each other. Field pack events are re-raised as this control's events,
 * and InitDropDownContent copies the calendar appearance settings into the dropdown MonthCalendar
 * each time it is prepared.
 */
using System;

using System.Runtime.CompilerServices;
using System.Globalization;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;
using System.Reflection;
using System.Windows.Forms;
using Licensing;

namespace RenbeTra.SmartFieldPackEditor.DateTimePack
{
	/// <summary>
	/// A Masked Datetimepicker component
	/// </summary>
	[LicenseProviderAttribute(typeof(EditorLicenseProvider))]
	public class DateTimePicker : FieldPackEditor
	{
		#region Delegates
		/// <summary>
		/// Signature of the ValueChanging event, raised only through OnValueChanging.
		/// </summary>
		public delegate void CalendarValueChangingEventHandler(object sender, ValueChangingEventArgs e);
		#endregion

		#region Fields
		/// <summary>
		/// The one date field pack that owns the value, MinValue/MaxValue, CustomFormat and
		/// NullString; created once in the constructor and never replaced.
		/// </summary>
		private DateTimeFieldPack dateTimeFieldPack = null;
		/// <summary>
		/// Reentrancy guard for the Value setter: in Nullify mode the Checked setter assigns Value,
		/// and Value assigns Checked, so any nested Value assignment made while a set is in
		/// progress is dropped.
		/// </summary>
		private bool _valueSetInternally = false;
		/// <summary>
		/// Null means the calendar inherits this control's Font (see the CalendarFont getter).
		/// </summary>
		private Font _calendarFont = null;						
		/// <summary>
		/// Disable mode uses a DisablingCheckBoxFieldPack; Nullify ties the checked state to
		/// whether Value is null.
		/// </summary>
		private CheckBoxModes _checkBoxMode = FieldPackEditor.CheckBoxModes.Disable;
		private bool _showCalendarTodayButton = false;
		private bool _showCalendarClearButton = false;		
		/// <summary>
		/// Set when the Value setter accepts a new value; ShouldSerializeValue returns it, so the
		/// designer writes Value only after such an assignment.
		/// </summary>
		private bool _looselyChanged = false;
		/// <summary>
		/// Set in OnDropDown and cleared in OnCloseUp; exposed read-only through IsDroppedDown.
		/// </summary>
		private bool _dropDownVisible = false;

		/// <summary>
		/// Calendar colors are only stored here and are copied to the MonthCalendar in
		/// InitDropDownContent; initial values match the DefaultValue attributes of their
		/// properties.
		/// </summary>
		private	Color _CalendarForeColor = SystemColors.ControlText;
		private	Color _CalendarMonthBackground = SystemColors.Window;
		private	Color _CalendarTitleBackColor = SystemColors.ActiveCaption;
		private	Color _CalendarTitleForeColor = SystemColors.ActiveCaptionText;
		private	Color _CalendarTrailingForeColor = SystemColors.GrayText;
		private	Color _CalendarSelectedDateForeColor = SystemColors.HighlightText;
		private	Color _CalendarSelectedDateBackColor = SystemColors.Highlight;
		private	Color _CalendarTodayRectColor = Color.Red;
		private	Color _CalendarDayNamesForeColor = SystemColors.WindowText;		
		/// <summary>
		/// Checked state used while no checkbox field pack exists; ShowCheckBox copies it into a
		/// newly inserted checkbox.
		/// </summary>
		private bool _Checked = true;

		/// <summary>
		/// Text treated as null by both the Value and Text setters, alongside the empty string.
		/// </summary>
		private string _nullString = "";
		/// <summary>
		/// Long maps to the "D" pattern in the Format setter, which matches the initial
		/// _customFormat.
		/// </summary>
		private DateTimePickerFormat _format = DateTimePickerFormat.Long;
		/// <summary>
		/// Applied to the field pack only while Format is Custom, except in the constructor, which
		/// starts the pack with it.
		/// </summary>
		private string _customFormat = "D";
		private string _todayLabel = "Today";
		private string _clearLabel = "Clear";
    
		#endregion
    
		#region Constructors

		public DateTimePicker() : base()
		{	
						
			dateTimeFieldPack = new DateTimeFieldPack(CustomFormat);;
			this.AddFieldPack(dateTimeFieldPack);
			dateTimeFieldPack.FieldSeparatorWidth = 0;
			// These subscriptions route field pack events through the Internal* handlers to this
			// control's public events.
			dateTimeFieldPack.ValueChanged += new EventHandler(InternalValueChanged);			
			dateTimeFieldPack.DataBindingsUpdated += new EventHandler(InternalDataBindingsUpdated);
			dateTimeFieldPack.CustomFormatChanged += new EventHandler(InternalCustomFormatChanged);
			// The default range is the WinForms DateTimePicker limits, which
			// ShouldSerializeMinDate/MaxDate treat as unchanged.
			MinDate = System.Windows.Forms.DateTimePicker.MinimumDateTime;
			MaxDate = System.Windows.Forms.DateTimePicker.MaximumDateTime;
			// Assigns the field pack directly, bypassing the Value setter's range check and
			// Nullify handling; the next line clears _looselyChanged so nothing set during
			// construction is serialized as Value.
			dateTimeFieldPack.Value = DateTime.Now;
			_looselyChanged = false;
			ShowDropDown = true;
			
		}		

		#endregion
    
		#region Public Properties

		[Category("Appearance"),Description("Font used by the dropdown calendar.")]
		[AmbientValue(null), Localizable(true)]
		public Font CalendarFont
		{
			get
			{
				// Falls back to the control's Font while no calendar font is stored.
				return _calendarFont == null ? this.Font : _calendarFont;
			}

			set
			{
				// Skips only an equal non-null font; assigning null drops the stored font and
				// reverts to this.Font.
				if (_calendarFont == null || value == null || !value.Equals(_calendarFont))
					_calendarFont = value;			
			}
		}

		[Description("Color used to display the day numbers in the dropdown month calendar.")]
		[Category("Appearance")]
		[DefaultValue(typeof(Color), "ControlText")]
		public Color CalendarForeColor
		{
			get 
			{ 
				return this._CalendarForeColor; 
			}  
			set 
			{ 
				// Empty colors are rejected; MethodBase reports the accessor name, so the message
				// reads like "name.set_CalendarForeColor cannot be empty".
				if (value.IsEmpty) 
					throw new ArgumentException(this.Name + "." + MethodBase.GetCurrentMethod().Name + " cannot be empty");
				// No repaint happens here; an open calendar keeps its old color until
				// InitDropDownContent runs again.
				if (!value.Equals(this._CalendarForeColor))
				{
					this._CalendarForeColor = value; 
				}
			}
		}

		[Description("The background color displayed withing the dropdown month calendar.")]
		[Category("Appearance")]
		[DefaultValue(typeof(Color), "Window")]
		public Color CalendarMonthBackground
		{
			get 
			{ 
				return this._CalendarMonthBackground; 
			}  
			set 
			{ 
				if (value.IsEmpty) 
					throw new ArgumentException(this.Name + "." + MethodBase.GetCurrentMethod().Name + " cannot be empty");
				if (!value.Equals(this._CalendarMonthBackground))
				{
					this._CalendarMonthBackground = value; 
				}
			}
		}

		[Description("The color used to paint the background of the dropdown month calendar's header.")]
		[Category("Appearance")]
		[DefaultValue(typeof(Color), "ActiveCaption")]
		public Color CalendarTitleBackColor
		{
			get 
			{ 
				return this._CalendarTitleBackColor; 
			}  
			set 
			{ 
				if (value.IsEmpty) 
					throw new ArgumentException(this.Name + "." + MethodBase.GetCurrentMethod().Name + " cannot be empty");
				if (!value.Equals(this._CalendarTitleBackColor))
				{
					this._CalendarTitleBackColor = value; 
				}
			}
		}

		[Description("The color used to display the month and year strings in the dropdown month calendar's header.")]
		[Category("Appearance")]
		[DefaultValue(typeof(Color), "ActiveCaptionText")]
		public Color CalendarTitleForeColor
		{
			get 
			{ 
				return this._CalendarTitleForeColor; 
			}  
			set 
			{ 
				if (value.IsEmpty) 
					throw new ArgumentException(this.Name + "." + MethodBase.GetCurrentMethod().Name + " cannot be empty");
				if (!value.Equals(this._CalendarTitleForeColor))
				{
					this._CalendarTitleForeColor = value; 
				}
			}
		}

		[Description("The Color used to display the days of the week labels in the dropdown month calendar.")]
		[Category("Appearance")]
		[DefaultValue(typeof(Color), "WindowText")]
		public Color CalendarDayNamesForeColor
		{
			get 
			{ 
				return this._CalendarDayNamesForeColor; 
			}  
			set 
			{ 				
				if (value.IsEmpty) 
					throw new ArgumentException(this.Name + "." + MethodBase.GetCurrentMethod().Name + " cannot be empty");
				if (!value.Equals(this._CalendarDayNamesForeColor))
				{
					this._CalendarDayNamesForeColor = value; 
				}
			}
		}

		[Description("The color used to display the day numbers (of the previous and next months) in the dropdown month calendar.")]
		[Category("Appearance")]
		[DefaultValue(typeof(Color), "GrayText")]
		public Color CalendarTrailingForeColor
		{
			get 
			{ 
				return this._CalendarTrailingForeColor; 
			}  
			set 
			{ 
				if (value.IsEmpty) 
					throw new ArgumentException(this.Name + "." + MethodBase.GetCurrentMethod().Name + " cannot be empty");
				if (!value.Equals(this._CalendarTrailingForeColor))
				{
					this._CalendarTrailingForeColor = value; 
				}
			}
		}

		[Description("The color used to paint the background of the selected date in the dropdown month calendar.")]
		[Category("Appearance")]
		[DefaultValue(typeof(Color), "Highlight")]		
		public Color CalendarSelectedDateBackColor
		{
			get 
			{ 
				return this._CalendarSelectedDateBackColor; 
			}  
			set 
			{ 
				if (value.IsEmpty) 
					throw new ArgumentException(this.Name + "." + MethodBase.GetCurrentMethod().Name + " cannot be empty");
				if (!value.Equals(this._CalendarSelectedDateBackColor))
				{
					this._CalendarSelectedDateBackColor = value; 
				}
			}
		}

		[Description("The color used to paint the text of the selected date in the dropdown month calendar.")]
		[Category("Appearance")]
		[DefaultValue(typeof(Color), "HighlightText")]
		public Color CalendarSelectedDateForeColor
		{
			get 
			{ 
				return this._CalendarSelectedDateForeColor; 
			}  
			set 
			{ 				
				if (value.IsEmpty) 
					throw new ArgumentException(this.Name + "." + MethodBase.GetCurrentMethod().Name + " cannot be empty");
				if (!value.Equals(this._CalendarSelectedDateForeColor))
				{
					this._CalendarSelectedDateForeColor = value; 
				}
			}
		}

		[Description("The color used to paint the rectangle around the today date in the dropdown month calendar.")]
		[Category("Appearance")]
		[DefaultValue(typeof(Color), "Red")]
		public Color CalendarTodayRectColor
		{
			get 
			{ 
				return this._CalendarTodayRectColor; 
			}  
			set 
			{ 
				if (value.IsEmpty) 
					throw new ArgumentException(this.Name + "." + MethodBase.GetCurrentMethod().Name + " cannot be empty");
				if (!value.Equals(this._CalendarTodayRectColor))
				{
					this._CalendarTodayRectColor = value; 
				}
			}
		}

		/// <summary>
		/// Gets and sets the checked property for the checkbox
		/// </summary>
		/// <value>true if the control is checked, false otherwise</value>
		[Category("Behavior")]
		[Bindable(true)]
		[DefaultValue(true)]
		public bool Checked
		{
			get
			{
				// While a checkbox is shown, its field is the source of truth and _Checked may be
				// stale.
				FieldPack fieldPack = GetFieldPack(CheckBoxFieldPack.FieldPackName);

				if (fieldPack != null)
				{
					CheckboxField checkboxField = (CheckboxField)fieldPack.GetField(CheckboxField.CheckboxFieldName);
					return checkboxField.Checked;
				}
				else
					return _Checked;
			}

			set
			{
				// Compares against the getter, so with a checkbox present the check is against the
				// checkbox field, not _Checked.
				if (this.Checked == value)
					return;
					
				_Checked = value;					
				
				
				// In Nullify mode, checking restores dateTimeFieldPack.PreviousValue and
				// unchecking clears Value; the Value setter may call back into Checked, and its
				// reentrancy guard stops the loop.
				if (this.CheckBoxMode == CheckBoxModes.Nullify)
				{
					if (_Checked)
						this.Value = this.dateTimeFieldPack.PreviousValue;
					else
						this.Value = null;
				}										
				
				// The checkbox field is updated after Value, then CheckedChanged and
				// DataBindingsUpdated are raised with this control as sender.
				FieldPack fieldPack = GetFieldPack(CheckBoxFieldPack.FieldPackName);

				if (fieldPack != null)
				{
					CheckboxField checkboxField = (CheckboxField)fieldPack.GetField(CheckboxField.CheckboxFieldName);
					checkboxField.Checked = value;
				}	

				if (this._checkedChanged != null)
					_checkedChanged(this, EventArgs.Empty);

				if (this._dataBindingsUpdated != null)
					this._dataBindingsUpdated(this, EventArgs.Empty);				
			}
		}

		/// <summary>
		/// Gets or sets the checkbox mode of the control.
		/// </summary>
		[DefaultValue(CheckBoxModes.Disable)]
		[Category("Behavior")]
		public CheckBoxModes CheckBoxMode
		{
			get { return _checkBoxMode; }

			set
			{
				if (this._checkBoxMode != value)
				{
					this._checkBoxMode = value;
					
					// Switching into Nullify immediately enforces the rule: checked with a null
					// value restores PreviousValue, and unchecked with a value clears it.
					if (this._checkBoxMode == FieldPackEditor.CheckBoxModes.Nullify)
					{
						if (this.Checked)
						{
							if (this.Value == null)
								this.Value = dateTimeFieldPack.PreviousValue;
						}
						else
						{
							if (!this.Checked)
							{
								if (this.Value != null)
									this.Value = null;
							}
						}
					}

					// Hiding and re-showing rebuilds the checkbox pack so its class matches the
					// new mode; BeginUpdate/EndUpdate wrap the two changes.
					if (this.ShowCheckBox)
					{
						BeginUpdate();
						this.ShowCheckBox = false;
						this.ShowCheckBox = true;
						EndUpdate();
					}	
				}							
			}
		}

		[DefaultValue(false)]
		[Category("Appearance")]
		public override bool ShowCheckBox
		{
			get
			{
				return base.ShowCheckBox;
			}

			set
			{
				if (this.ShowCheckBox != value)
				{
					if (value == false)
					{
						// Removing handlers with new delegate instances works because delegates
						// compare equal on target and method.
						CheckBoxFieldPack cbFieldPack = (CheckBoxFieldPack)GetFieldPack(CheckBoxFieldPack.FieldPackName);
						
						if (cbFieldPack != null)
						{
							cbFieldPack.DataBindingsUpdated -= new EventHandler(InternalDataBindingsUpdated);
							cbFieldPack.CheckedChanged -= new EventHandler(InternalCheckedChanged);
						}

						// The checkbox pack's index is 1 when a dropdown or up-down is shown and 0
						// otherwise; removal must use the same rule as the insertion below.
						RemoveFieldPack(ShowDropDown || ShowUpDown ? 1 : 0);
					}
					else
					{		
						CheckBoxFieldPack checkBoxFieldPack;

						// Only Disable mode gets the disabling variant; Nullify and any other mode
						// use the plain checkbox pack.
						if (CheckBoxMode == CheckBoxModes.Disable)
							checkBoxFieldPack = new DisablingCheckBoxFieldPack();
						else
							checkBoxFieldPack = new CheckBoxFieldPack();

						checkBoxFieldPack.DataBindingsUpdated += new EventHandler(InternalDataBindingsUpdated);
						checkBoxFieldPack.CheckedChanged += new EventHandler(InternalCheckedChanged);

						InsertFieldPack(checkBoxFieldPack, ShowDropDown || ShowUpDown ? 1 : 0);
					}					

					// The base flag is changed only after the field pack list has been updated.
					base.ShowCheckBox = value;

					// A new checkbox starts with its own state, so _Checked is pushed into it
					// through the setter, which also applies the Nullify rule and raises events;
					// after removal the getter reads _Checked, so this does nothing.
					if (Checked != _Checked)
						Checked = _Checked;
				}
			}
		}

		[DefaultValue(true)]
		public override bool ShowDropDown
		{
			get
			{
				return base.ShowDropDown;
			}

			set
			{
				base.ShowDropDown = value;
			}
		}

		[DefaultValue(false)]
		[Category("Appearance")]
		public bool ShowCalendarTodayButton
		{
			get
			{
				return this._showCalendarTodayButton;
			}

			set
			{
				this._showCalendarTodayButton = value;
			}
		}

		[Category("Appearance"),Description("Label of the Today button in the dropdown calendar.")]
		[DefaultValue("Today")]
		public string CalendarTodayLabel
		{
			get
			{
				return this._todayLabel;
			}

			set
			{
				this._todayLabel = value;
			}
		}

		[DefaultValue(false)]
		[Category("Appearance")]
		public bool ShowCalendarClearButton
		{
			get
			{
				return this._showCalendarClearButton;
			}

			set
			{
				this._showCalendarClearButton = value;
			}
		}

		[Category("Appearance"), Description("Label of the Clear button in the dropdown calendar.")]
		[DefaultValue("Clear")]
		public string CalendarClearLabel
		{
			get
			{
				return this._clearLabel;
			}

			set
			{
				this._clearLabel = value;
			}
		}

		[Category("Appearance")]
		[DefaultValue(true)]
		public bool FixedWidth
		{
			get
			{
				return dateTimeFieldPack.FixedWidth;
			}

			set
			{
				dateTimeFieldPack.FixedWidth = value;
			}
		}

		[DefaultValue("")]
		[Category("Appearance")]
		public string NullString
		{
			get
			{
				return this._nullString;
			}

			set
			{
				this._nullString = value;
				dateTimeFieldPack.NullString = this._nullString;
			}
		}
		
		[DefaultValue(false)]
		[Category("Behavior")]
		public bool AcceptsDeleteKey
		{
			get
			{
				return dateTimeFieldPack.AcceptsDeleteKey;
			}

			set
			{
				dateTimeFieldPack.AcceptsDeleteKey = value;
			}
		}
		
		[Category("Behavior")]
		[DefaultValue(false)]
		public bool AcceptsBackSpaceKey
		{
			get
			{
				return dateTimeFieldPack.AcceptsBackSpaceKey;
			}

			set
			{
				dateTimeFieldPack.AcceptsBackSpaceKey = value;
			}
		}

		protected override Size DefaultSize
		{
			get
			{
				// Default width is 200, and the height follows PreferredHeight.
				return new Size(200, PreferredHeight);
			}
		}

		[Category("Data")]
		[TypeConverter(typeof(DateTimeValueConverter))]
		[RefreshProperties(RefreshProperties.All)]
		[Editor("System.ComponentModel.Design.DateTimeEditor, System.Design", typeof(UITypeEditor))]
		[Bindable(true)]
		public object Value
		{
			set
			{				
				// Drops nested assignments made by the Checked setter while a Value set is already
				// running.
				if (_valueSetInternally)
					return;				

				_valueSetInternally = true;

				try
				{					
					object val = value;

					// Normalizes null-like input: the empty string or NullString,
					// DateTime.MinValue (whose Ticks is 0) and DBNull all become null. Any other
					// non-DateTime, such as an unparsed string, passes through and is rejected by
					// the next test.
					if (	value is string && 
						(NullString.Equals(value) || (value as string).Length == 0) ||
						
						(value is DateTime && (DateTime.MinValue.Equals(value) || ((DateTime)val).Ticks == 0)) ||

						value == DBNull.Value
					  )
						val = null;
					
					// Accepts only null or a DateTime within MinDate..MaxDate inclusive; anything
					// else is ignored without an exception. The != compares object references, so
					// a boxed date equal to the current one still counts as a change.
					if (((val is DateTime && (DateTime)val >= MinDate && (DateTime)val <= MaxDate) || val == null || val == DBNull.Value) && val != dateTimeFieldPack.Value)
					{	
						// Any accepted assignment marks Value for designer serialization.
						this._looselyChanged = true;						
												
						// Nullify mode makes the checkbox follow the value: null unchecks it and a
						// date checks it, before the field pack receives the value.
						if (this.CheckBoxMode == CheckBoxModes.Nullify)
						{
							if (val == null && this.Checked)
								this.Checked = false;
							else if (val != null)
							{
								if (!this.Checked)
									this.Checked = true;
							}
						}
												
						// When the value switches between null and non-null in either direction,
						// selection is reset to the first editable field.
						bool nullBefore = dateTimeFieldPack.IsNull;						
						dateTimeFieldPack.Value = val;										
							
						if (!nullBefore && dateTimeFieldPack.IsNull ||
							nullBefore && !dateTimeFieldPack.IsNull)							
						{
							SelectFirstEditableField();
						}
					}	
				}
				finally
				{					
					// Clearing in finally keeps the guard from staying set if the field pack
					// throws.
					_valueSetInternally = false;
				}
			}


			// Returns whatever the field pack holds, null when the value is cleared.
			get { return dateTimeFieldPack.Value;}
		}

		[Category("Data")]
		[RefreshProperties(RefreshProperties.All)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public override string Text
		{
			get
			{
				return base.Text;
			}

			set
			{
				try
				{
					// Null, empty or NullString input clears Value; other input must match the
					// field pack's current CustomFormat exactly in its culture.
					if (value == null || value.Length == 0 || value.Equals(NullString))
						this.Value = null;
					else
						this.Value = DateTime.ParseExact(value, dateTimeFieldPack.CustomFormat, dateTimeFieldPack.CultureInfo);
				
					// After an exact parse, base.Text keeps the caller's string as given.
					base.Text = value;
				}
					
				catch (Exception)
				{
					// Fallback: a general culture parse, with base.Text then rebuilt from GetText;
					// if this also fails, the exception is swallowed and Value and Text are
					// unchanged.
					try
					{
						//If it couldn't be parsed with the CustomFormat, try with the culture					
						this.Value = DateTime.Parse(value, dateTimeFieldPack.CultureInfo);
						base.Text = this.GetText();
					}
					catch {;}
				}
			}
		}

		[Browsable(false), 
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]		
		public DateTime AbsoluteMinDate
		{
			get
			{
				// Bounds come from the calendar of the control's CultureInfo and cap the MinDate
				// and MaxDate setters.
				return CultureInfo.Calendar.MinSupportedDateTime;
			}
		}

		[Browsable(false), 
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public DateTime AbsoluteMaxDate
		{
			get
			{
				return CultureInfo.Calendar.MaxSupportedDateTime;					
			}
		}

		[Category("Behavior")]
		[TypeConverter(typeof(DateTimeValueConverter))]
		public DateTime MinDate
		{
			get
			{
				// The cast relies on the field pack always holding a DateTime minimum, which the
				// constructor sets.
				return (DateTime)dateTimeFieldPack.MinValue;
			}

			set
			{
				// Invalid values are silently ignored: the new minimum must differ, lie strictly
				// below MaxDate and not precede AbsoluteMinDate. To move the whole range above the
				// current MaxDate, set MaxDate first, or MinDate is rejected.
				if (value != MinDate && value < MaxDate && value >= AbsoluteMinDate)
				{
					dateTimeFieldPack.MinValue = value;

					// A value now below the range is clamped up to MinDate through the Value
					// setter.
					if (Value != null && (DateTime)Value < MinDate)
						Value = MinDate;
				}
			}
		}

		[Category("Behavior")]
		[TypeConverter(typeof(DateTimeValueConverter))]
		public DateTime MaxDate
		{
			get
			{
				return (DateTime)dateTimeFieldPack.MaxValue;
			}

			set
			{
				// Mirror of MinDate: the new maximum must lie strictly above MinDate and within
				// AbsoluteMaxDate.
				if (value != MaxDate && value > MinDate && value <= AbsoluteMaxDate)
				{
					dateTimeFieldPack.MaxValue = value;

					// A value now above the range is clamped down to MaxDate through the Value
					// setter.
					if (Value != null && (DateTime)Value > MaxDate)
						Value = MaxDate;
				}
			}
		}
		
		[DefaultValue(DateTimePickerFormat.Long)]
		[Category("Appearance")]
		[RefreshProperties(RefreshProperties.All)]
		public DateTimePickerFormat Format
		{
			get
			{
				return _format;
			}
			set
			{
				if (_format != value)
				{
					_format = value;
				
					// Maps the preset to a standard .NET pattern: Long "D", Short "d", Time "t";
					// Custom uses the stored _customFormat.
					if (_format == DateTimePickerFormat.Long)
						dateTimeFieldPack.CustomFormat = "D";
					else if (_format == DateTimePickerFormat.Short)
						dateTimeFieldPack.CustomFormat = "d";
					else if (_format == DateTimePickerFormat.Time)
						dateTimeFieldPack.CustomFormat = "t";
					else
						dateTimeFieldPack.CustomFormat = _customFormat;

					// Refreshes base.Text so it shows the value in the new format.
					base.Text = this.GetText();
				}
			}
		}

		[DefaultValue("D")]
		[TypeConverter(typeof(LabelStringConverter))]
		[RefreshProperties(RefreshProperties.All)]
		[Category("Appearance")]
		public virtual string CustomFormat
		{
			get { return _customFormat; }

			set 
			{  
				// Null-safe inequality test, so assigning null when a format is stored counts as a
				// change.
				if (value != null ? !value.Equals(_customFormat) : _customFormat != null)
				{
					_customFormat = value;

					// Outside Custom mode the new pattern is only stored; the Format setter
					// applies it once Format becomes Custom.
					if (_format == DateTimePickerFormat.Custom)
						dateTimeFieldPack.CustomFormat = _customFormat;
						
					base.Text = this.GetText();
				}
			}
		}		

		public override string  GetText()
		{
			// A null value yields the empty string here rather than NullString.
			if (this.Value == null)
				return "";
			
			return base.GetText ();
		}

		protected virtual void OnValueChanged(FieldPack fieldPack, System.EventArgs eventargs)
		{ 
			// base.Text is refreshed before handlers run; handlers receive the field pack, not
			// this control, as sender.
			base.Text = GetText();

			if (_valueChanged != null)
				_valueChanged(fieldPack, eventargs);		
		}

		/// <summary>
		/// Nothing in this class calls this method; being protected internal, other code in the
		/// assembly can raise ValueChanging through it.
		/// </summary>
		protected internal virtual void OnValueChanging(object sender, ValueChangingEventArgs eventargs)
		{
			if (_valueChanging != null)
				_valueChanging(sender, eventargs);
		}

		private void InternalValueChanged (object sender, System.EventArgs eventargs)
		{			
			// In Nullify mode the checkbox is set from the field pack's null state, with
			// InternalCheckedChanged detached meanwhile so the change does not feed back into
			// Value.
			if (CheckBoxMode == CheckBoxModes.Nullify)
			{
				CheckBoxFieldPack cbFieldPack = (CheckBoxFieldPack)GetFieldPack(CheckBoxFieldPack.FieldPackName);

				if (cbFieldPack != null)
					cbFieldPack.CheckedChanged -= new EventHandler(InternalCheckedChanged);
				
				this.Checked = !dateTimeFieldPack.IsNull;

				if (cbFieldPack != null)
					cbFieldPack.CheckedChanged += new EventHandler(InternalCheckedChanged);
			}

			// The cast requires the sender to be a FieldPack, which holds for the date pack
			// subscription made in the constructor.
			OnValueChanged((FieldPack)sender, eventargs);
		}

		protected virtual void OnDataBindingsUpdated(FieldPack fieldPack, System.EventArgs eventargs)
		{ 
			if (_dataBindingsUpdated != null)
				_dataBindingsUpdated(fieldPack, eventargs);
		}

		/// <summary>
		/// Shared by the date pack and the checkbox pack; the cast requires a FieldPack sender.
		/// </summary>
		private void InternalDataBindingsUpdated(Object sender, EventArgs args)
		{
			OnDataBindingsUpdated((FieldPack)sender, args);
		}

		public bool IsDroppedDown
		{
			get
			{
				return this._dropDownVisible;
			}
		}
		
		protected override void OnCloseUp(DropDownEventArgs eventargs)
		{
			_dropDownVisible = false;
			base.OnCloseUp(eventargs);
		}
		
		protected override void OnDropDown(DropDownEventArgs eventargs)
		{
			// Requires the content to be a MonthCalendarDropDown; otherwise the as-cast yields
			// null and the property access throws.
			IDropDownContent content = eventargs.DropDownContainer.DropDownContent;

			if (RightToLeft == RightToLeft.Yes)
				(content as MonthCalendarDropDown).RightToLeft = RightToLeft.Yes;
			else
				(content as MonthCalendarDropDown).RightToLeft = RightToLeft.No;			

			// The flag is set before base raises the event, and OnCloseUp clears it before base,
			// so handlers see the matching IsDroppedDown value.
			_dropDownVisible = true;
			base.OnDropDown(eventargs);
		}

		/// <summary>
		/// Found by name by the WinForms designer; the font is written only when one has been
		/// assigned.
		/// </summary>
		private bool ShouldSerializeCalendarFont()
		{
			return _calendarFont != null;
		}

		/// <summary>
		/// The only color with a ShouldSerialize method; the other colors rely on their
		/// DefaultValue attributes.
		/// </summary>
		private bool ShouldSerializeCalendarForeColor()
		{
			return !this._CalendarForeColor.Equals(SystemColors.ControlText);
		}

		/// <summary>
		/// Called when the user toggles the checkbox pack; it writes _Checked directly rather than
		/// through Checked, so the checkbox field is not rewritten and DataBindingsUpdated is not
		/// raised. Handlers get the checkbox pack as sender.
		/// </summary>
		private void InternalCheckedChanged(object sender, System.EventArgs eventargs)
		{	
			//Sync value and checkbox state
			this._Checked = (bool)((CheckBoxFieldPack)sender).Value;

			if (CheckBoxMode == CheckBoxModes.Nullify)
			{
				if (this._Checked)
					this.Value = this.dateTimeFieldPack.PreviousValue;
				else
					this.Value = null;
			}


			if (this._checkedChanged != null)
				_checkedChanged(sender, EventArgs.Empty);		
		}
		
		/// <summary>
		/// Runs each time dropdown content is prepared and copies every calendar setting; content
		/// that is not a MonthCalendar is left untouched.
		/// </summary>
		public override void InitDropDownContent(IDropDownContent content)
		{
			MonthCalendar calendar = content as MonthCalendar;

			if (calendar != null)
			{
				calendar.Font = CalendarFont;
				calendar.ForeColor = CalendarForeColor;
				calendar.BackColor = CalendarMonthBackground;
				calendar.TitleBackColor = CalendarTitleBackColor;
				calendar.TitleForeColor = CalendarTitleForeColor;
				calendar.TrailingForeColor = CalendarTrailingForeColor;
				calendar.DayNamesForeColor = CalendarDayNamesForeColor;
				calendar.SelectedDateBackColor = CalendarSelectedDateBackColor;
				calendar.SelectedDateForeColor = CalendarSelectedDateForeColor;
				calendar.TodayRectColor = CalendarTodayRectColor;
				calendar.CultureInfo = CultureInfo;
				calendar.TodayLabel = CalendarTodayLabel;
				calendar.ClearLabel = CalendarClearLabel;
				calendar.ShowTodayButton = ShowCalendarTodayButton;
				calendar.ShowClearButton = ShowCalendarClearButton;
				// The calendar gets a Clone of DrawManager rather than this control's instance.
				calendar.DrawManager = (CustomDrawManager)this.DrawManager.Clone();		
			}
		}

		/// <summary>
		/// Determines if the MinDate should be serialized. The value is serialized only if it is different from its default value.
		/// </summary>
		/// <returns>true if the MinDate should be serialized, false otherwise.</returns>
		private bool ShouldSerializeMinDate()
		{
			// Compares against the same limit the constructor assigns.
			return MinDate != System.Windows.Forms.DateTimePicker.MinimumDateTime;
		}

		/// <summary>
		/// Determines if the MaxDate should be serialized. The value is serialized only if it is different from its default value.
		/// </summary>
		/// <returns>true if the MaxDate should be serialized, false otherwise.</returns>
		private bool ShouldSerializeMaxDate()
		{
			return MaxDate != System.Windows.Forms.DateTimePicker.MaximumDateTime;
		}		

		#endregion
		
		#region Private Methods
		
		/// <summary>
		/// Value is written by the designer only after the Value setter has accepted a value since
		/// construction.
		/// </summary>
		private bool ShouldSerializeValue()
		{
			return _looselyChanged;
		}					

		/// <summary>
		/// A format change alters the field layout, so fields are repositioned with a temporary
		/// Graphics, which using disposes, before the first editable field is selected and the
		/// horizontal offset is recalculated.
		/// </summary>
		private void InternalCustomFormatChanged(object sender, EventArgs args)
		{
			using (Graphics g = this.CreateGraphics())
			{
				RepositionFields(g);
			}

			SelectFirstEditableField();
			CalculateHorizontalOffset();			
		}		

		#endregion

		#region Events

		/// <summary>
		/// Explicit accessors marked Synchronized lock on this instance while handlers are added or
		/// removed.
		/// </summary>
		private EventHandler _checkedChanged;		
		public event EventHandler CheckedChanged
		{
			[MethodImpl(MethodImplOptions.Synchronized)] add{_checkedChanged += value;}
			[MethodImpl(MethodImplOptions.Synchronized)] remove{_checkedChanged -= value;}
		}		

		private EventHandler _valueChanged;
		public event EventHandler ValueChanged
		{
			[MethodImpl(MethodImplOptions.Synchronized)] add{_valueChanged += value;}
			[MethodImpl(MethodImplOptions.Synchronized)] remove{_valueChanged -= value;}
		}

		/// <summary>
		/// Raised only by OnValueChanging, with the sender that method receives.
		/// </summary>
		private CalendarValueChangingEventHandler _valueChanging;
		public event CalendarValueChangingEventHandler ValueChanging
		{
			[MethodImpl(MethodImplOptions.Synchronized)] add{_valueChanging += value;}
			[MethodImpl(MethodImplOptions.Synchronized)] remove{_valueChanging -= value;}
		}

		private EventHandler _dataBindingsUpdated;
		public event EventHandler DataBindingsUpdated
		{
			[MethodImpl(MethodImplOptions.Synchronized)] add{_dataBindingsUpdated += value;}
			[MethodImpl(MethodImplOptions.Synchronized)] remove{_dataBindingsUpdated -= value;}
		}
		#endregion
	}
}
