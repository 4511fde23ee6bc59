/*
 * Edits a DateTime as a row of separate fields built from a .NET date/time format string.
 * ParseFormat expands a one-letter standard specifier into the culture's pattern, splits the
 * pattern with a regex into literal text, separators and date/time tokens, and adds one field for
 * each. UpdateFields then copies the current value into those fields. When the user edits one
 * field, ComputeAndSetValueFromField builds a whole new DateTime from it and offers it to the
 * owning DateTimePicker's ValueChanging handler before storing it. Fields are rebuilt each time
 * CustomFormat or OwnerEditor is set; the constructor only stores the format.
 */
using System;
using System.Text.RegularExpressions;
using System.Globalization;
using System.ComponentModel;

namespace RenbeTra.SmartFieldPackEditor.DateTimePack
{
   public class DateTimeFieldPack : FieldPack
   {
      /// <summary>Custom format of the abbreviated month name.</summary>
      public const string CustomValueMMM = "MMM";

      #region Private Variables

        /// <summary>
        /// Default bounds, copied into MaxValue and MinValue by the constructor; the Value setter
        /// clamps every incoming DateTime to MinValue..MaxValue.
        /// </summary>
        private static System.DateTime maximumDateTime=new System.DateTime(9998, 12, 31);
        private static System.DateTime minimumDateTime=new System.DateTime(1753, 1, 1);

      /// <summary>
      /// Holds a boxed DateTime, or null when the pack is empty (IsNull is then true).
      /// </summary>
      private object currentValue;
      /// <summary>
      /// The raw format as given, which may be a one-letter standard specifier; it is only expanded
      /// and tokenized inside ParseFormat.
      /// </summary>
      private string customFormat=null;

      #endregion

      #region Constructors

      /// <summary>
      /// FieldPackName is static readonly, so it can only be assigned here or in its declaration;
      /// instances copy it into Name.
      /// </summary>
      static DateTimeFieldPack()
      {
         FieldPackName = "Date Field";
      }

      /// <summary>
      /// Builds no fields: the format is parsed later, when CustomFormat or OwnerEditor is
      /// assigned.
      /// </summary>
      public DateTimeFieldPack(string format)
      {
         PreviousValue = DateTime.Now;
            MaxValue = MaximumDateTime;
            MinValue = MinimumDateTime;
         this.customFormat = format;

         Name = FieldPackName;
         CanBeEditedWithDropDown = true;
      }

      #endregion

      #region Public Fields

        public static System.DateTime MaximumDateTime
        {
            get { return DateTimeFieldPack.maximumDateTime; }
        }

        public static System.DateTime MinimumDateTime
        {
            get { return DateTimeFieldPack.minimumDateTime; }
        }   

      public static readonly string FieldPackName;

      #endregion

      #region properties

      public override object Value
      {
         get
         {
            return currentValue;
         }
         set
         {
            // Every path through the setter stays inside the BeginValueSet/EndValueSet pair,
            // including the branch where nothing changes.
            BeginValueSet();

            // Work happens only when the new value differs from the stored one; an equal value
            // just refreshes the layout when the width is not fixed.
            if( (currentValue == null && value != null)|| 
               (currentValue != null && !currentValue.Equals(value)) )
            {
               object lastValue = currentValue;

               // Only an exact DateTime is stored; null, DBNull or any other type empties the pack
               // instead.
               if( value != null && value!= System.DBNull.Value && value.GetType() == typeof(System.DateTime) )
               {
                  System.DateTime v = (System.DateTime)value;
                     // Out-of-range dates are clamped rather than rejected, so 1700-06-01 with the
                     // default bounds is stored as 1753-01-01.
                     if (v > (System.DateTime)MaxValue)
                        currentValue = MaxValue;
                     else if (v < (System.DateTime)MinValue)
                        currentValue = MinValue;
                     else
                currentValue = v;
                  IsNull = false;
               }
               else
               {
                  // The empty branch clears the fields through ResetEmptyFieldPack before the
                  // value becomes null.
                  ResetEmptyFieldPack();
                  currentValue = null;
                  IsNull = true;
               }

               // Checked after clamping: a different value that clamps to the bound already stored
               // leaves currentValue equal to lastValue, so the fields are not refreshed.
               if (IsNull || (currentValue != null && (lastValue == null || !currentValue.Equals(lastValue))))
                  UpdateFields();

               // For the same reason, the base setter is only reached when the stored value really
               // changed.
               if( currentValue == null && lastValue != null ||
                   currentValue != null && currentValue.Equals(lastValue) == false )
                  base.Value = currentValue; // raise the event
            }
            else if( !FixedWidth )
            {
               // An equal value still triggers a horizontal offset and layout recalculation when
               // the pack is not fixed-width.
               OwnerEditor.CalculateHorizontalOffset();
               OwnerEditor.RecalcLayout();
                }

            EndValueSet();
         }
      }

      #endregion

      #region Events

      /// <summary>
      /// Raised by the CustomFormat setter after the fields have been rebuilt.
      /// </summary>
      public event EventHandler CustomFormatChanged;

      #endregion

      #region Public Properties

        public string CustomFormat
      {
         get
         {
                return this.customFormat;
         }
         set
         {
                // The order is store, rebuild the fields, then notify, so handlers of
                // CustomFormatChanged already see the new fields.
                this.customFormat = value;

                ParseFormat();
                
                if (CustomFormatChanged != null)
                    CustomFormatChanged(this, EventArgs.Empty);
            }
      }

      #endregion

      #region DateTime Standard Format Specifier

      /// <summary>
      /// Turns a one-character standard specifier into a pattern from this pack's CultureInfo; any
      /// other string is returned as is, except that a two-character string beginning with '%'
      /// loses the '%'. For example, "%d" becomes "d", which ParseFormat then reads as
      /// day-of-month, while "d" alone becomes the short date pattern.
      /// </summary>
      private string ExpandStandardFormat(string format)
        {
            if (format == "d")
            {   // using short date format
                format = CultureInfo.DateTimeFormat.ShortDatePattern;
            }
            else if (format == "D")
            {
                format = CultureInfo.DateTimeFormat.LongDatePattern;
            }
            else if (format == "f")
            {
                // "f", "g" and "G" are each built from two culture patterns joined by a space.
                format = CultureInfo.DateTimeFormat.LongDatePattern + " " + CultureInfo.DateTimeFormat.ShortTimePattern;
            }
            else if (format == "F")
            {
                format = CultureInfo.DateTimeFormat.FullDateTimePattern;
            }
            else if (format == "g")
            {
                format = CultureInfo.DateTimeFormat.ShortDatePattern + " " + CultureInfo.DateTimeFormat.ShortTimePattern;
            }
            else if (format == "G")
            {
                format = CultureInfo.DateTimeFormat.ShortDatePattern + " " + CultureInfo.DateTimeFormat.LongTimePattern;
            }
            else if( format=="m" || format=="M" )
            {
                format = CultureInfo.DateTimeFormat.MonthDayPattern;
            }
            else if (format == "o")
            {
                format = CultureInfo.DateTimeFormat.RFC1123Pattern;
            }
            else if (format == "r" || format == "R")
            {
                format = CultureInfo.DateTimeFormat.RFC1123Pattern;
            }
            else if (format == "s")
            {
                format = CultureInfo.DateTimeFormat.SortableDateTimePattern;
            }
            else if (format == "t")
            {
                format = CultureInfo.DateTimeFormat.ShortTimePattern;
            }
            else if (format == "T")
            {
                format = CultureInfo.DateTimeFormat.LongTimePattern;
            }
            else if (format == "u")
            {
                format = CultureInfo.DateTimeFormat.UniversalSortableDateTimePattern;
            }
            else if (format == "U")
            {
                format = CultureInfo.DateTimeFormat.FullDateTimePattern;
            }
            else if (format == "y" || format == "Y")
            {
                format = CultureInfo.DateTimeFormat.YearMonthPattern;
    }
            else if (format.Length == 2)
            {
                if (format[0] == '%')
                    format = format.Substring(1);
            }

            return format;
        }

      #endregion

      #region Overridden Properties

      /// <summary>
      /// Get or set CultureInfo for this field pack
      /// </summary>
      [TypeConverter(typeof(RenbeTra.SmartFieldPackEditor.DateTimePack.CultureInfoConverter))]
      public override CultureInfo CultureInfo
      {
         get
         {
            // For "r" or "R", a new invariant culture is returned on each call, so the RFC 1123
            // pattern, separators and designators do not depend on the base culture.
            if (CustomFormat.ToLower().Equals("r") )
               return new CultureInfo("");

            return base.CultureInfo;
         }
      }


      public override FieldPackEditor OwnerEditor
      {
         set
         {
            // The base owner is assigned first because ParseFormat brackets its work with the
            // owner's BeginUpdate/EndUpdate.
            base.OwnerEditor = value;

            ParseFormat();
         }
                        
        get
        {
            return base.OwnerEditor;
        }
    }

      #endregion

      #region Methods

      /// <summary>
      /// Retrieve fields from value
      /// </summary>
      protected override void UpdateFields()
      {
            // When the pack is null, nothing between Begin and End runs, so the fields keep
            // whatever ResetEmptyFieldPack left.
            BeginUpdateFields();

            if (IsNull == false)
            {
                DateTime value = (DateTime)this.Value;

                foreach (Field f in this)
                {
                    if (f.Name == HourField.FieldName)
                    {
                        f.Value = value.Hour;
                    }
                    else if (f.Name == MinuteField.FieldName)
                    {
                        f.Value = value.Minute;
                    }
                    else if (f.Name == SecondField.FieldName)
                    {
                        f.Value = value.Second;
                    }
                    else if (f.Name == DateKindField.FieldName)
                    {
                        f.Value = value.Kind;
                    }
                    else if (f.Name == DayNameField.FieldName)
                    {
                        // DayNameField and MonthNameField receive the numeric day and month, the
                        // same values as their numeric counterparts.
                        f.Value = value.Day;
                    }
                    else if (f.Name == DayOfMonthField.FieldName)
                    {
                        f.Value = value.Day;
                    }
                    else if (f.Name == MonthField.FieldName)
                    {
                        f.Value = value.Month;
                    }
                    else if (f.Name == MonthNameField.FieldName)
                    {
                        f.Value = value.Month;
                    }
                    else if (f.Name == SecondFractionField.FieldName)
                    {
                        // A second holds 10^7 ticks, so the fraction is the top MaxChars digits of
                        // the sub-second ticks. With MaxChars 3 and sub-second ticks 1,234,567:
                        // 1,234,567 / 10^4 = 123, and 123 % 1000 = 123.
                        f.Value = (int)((value.Ticks / (int)Math.Pow(10.0D, 7 - f.MaxChars)) % (int)Math.Pow(10.0D, f.MaxChars));
                    }
                    else if (f.Name == YearField.FieldName)
                    {
                        f.Value = value.Year;
                    }
                    else if (f.Name == AmPmField.FieldName)
                    {
                        // Uses the 24-hour value: hours 12 to 23 get the culture's PM designator.
                        f.Value = value.Hour >= 12 ? CultureInfo.DateTimeFormat.PMDesignator : CultureInfo.DateTimeFormat.AMDesignator;
                    }
                    else if (f.Name == FrameField.FieldName)
                    {
                        FrameField ff = f as FrameField;
                        // Ticks modulo one day's ticks give the time of day;
                        // the next step keeps only the part below one second (10^7 ticks).
                        long ticks = value.Ticks % TimeSpan.TicksPerDay;
                        int nbSecondTicks = (int)(ticks % TimeSpan.TicksPerSecond);
                        // The sub-second ticks scaled to a frame index. With 5,000,000 ticks at 30
                        // fps this rounds 15.0 to frame 15; the last frame is the most it gives.
                        f.Value = Math.Min((int)Math.Round((double)nbSecondTicks * ff.FramesPerSecond / TimeSpan.TicksPerSecond), ff.MaxValue);
                    }
                }

                // A little hack ! TimeZone field is a bit too-special !
                GetField(TimeZoneField.FieldName).Value = GetField(TimeZoneField.FieldName).Text;
                // The designator set in the loop is then overwritten with the field's own Text, as
                // is done for the time zone and era fields.
                GetField(AmPmField.FieldName).Value = GetField(AmPmField.FieldName).Text;
                GetField(EraField.FieldName).Value = GetField(EraField.FieldName).Text;
            }

            EndUpdateFields();
      }

      /// <summary>
      /// Get a reference to the drop down content
      /// </summary>
      public override IDropDownContent GetDropDownContent()
      {
         // The calendar gets the pack's current bounds, so it offers the same range the Value
         // setter clamps to.
         return new MonthCalendarDropDown((DateTime)base.MinValue,(DateTime)base.MaxValue);
      }

        /// <summary>
        /// Recompute source value and continue process to modify value of field
        /// </summary>
        public override bool ComputeAndSetValueFromField(Field editedField, object value)
        {
            // An empty pack has no date to edit, so a field edit is refused.
            if (Value == null)
                return false;

            // Compute final day of month according to the new month
            int dayOfMonth = 0;
            try
            {
                // Moving to a shorter month clamps the day: Jan 31 with month set to 2 in 2023
                // gives DaysInMonth 28, so dayOfMonth becomes 28 and the result is Feb 28.
                if (editedField is MonthField || editedField is MonthNameField)
                {
                    int nbDays = DateTime.DaysInMonth(((DateTime)Value).Year, (int)value);
                    if (((DateTime)Value).Day > nbDays)
                        dayOfMonth = nbDays;
                }
                else if (editedField is YearField)
                {
                    // Changing the year clamps Feb 29 the same way: Feb 29 2024 with year 2023
                    // gives 28.
                    int nbDays = DateTime.DaysInMonth((int)value, ((DateTime)Value).Month);
                    if (((DateTime)Value).Day > nbDays)
                        dayOfMonth = nbDays;
                }
            }
            catch (System.ArgumentOutOfRangeException)
            {
            }

            // Get last valid date 
            DateTime lastDate = (DateTime)Value;

            // Get Start date, extract Time Of Day part !
            long ticks = lastDate.Ticks % TimeSpan.TicksPerDay;
            // The DateTime constructors used below stop at whole seconds, so these sub-second
            // ticks are added back to keep the fraction unchanged.
            int nbSecondTicks = (int)(ticks % TimeSpan.TicksPerSecond);

            // Compute new date time for careting the ValueChanging event
            object newValueCustomDate = null;
            try
            {
                // An impossible day, such as 31 in April, throws inside the constructor, and the
                // catch below then returns false.
                if (editedField is DayOfMonthField)
                {
                    DateTime date = new DateTime(lastDate.Year, lastDate.Month, (int)value, lastDate.Hour, lastDate.Minute, lastDate.Second);
                    newValueCustomDate = date + new TimeSpan(nbSecondTicks);
                }
                else if (editedField is MonthField || editedField is MonthNameField)
                {
                    DateTime date = new DateTime(lastDate.Year, (int)value, dayOfMonth <= 0 ? lastDate.Day : dayOfMonth, lastDate.Hour, lastDate.Minute, lastDate.Second);
                    newValueCustomDate = date + new TimeSpan(nbSecondTicks);
                }
                else if (editedField is YearField)
                {
                    DateTime date = new DateTime((int)value, lastDate.Month, dayOfMonth <= 0 ? lastDate.Day : dayOfMonth, lastDate.Hour, lastDate.Minute, lastDate.Second);
                    newValueCustomDate = date + new TimeSpan(nbSecondTicks);
                }
                else if (editedField is HourField)
                {
                    DateTime date = new DateTime(lastDate.Year, lastDate.Month, lastDate.Day, (int)value, lastDate.Minute, lastDate.Second);
                    newValueCustomDate = date + new TimeSpan(nbSecondTicks);
                }
                else if (editedField is MinuteField)
                {
                    DateTime date = new DateTime(lastDate.Year, lastDate.Month, lastDate.Day, lastDate.Hour, (int)value, lastDate.Second);
                    newValueCustomDate = date + new TimeSpan(nbSecondTicks);
                }
                else if (editedField is SecondField)
                {
                    DateTime date = new DateTime(lastDate.Year, lastDate.Month, lastDate.Day, lastDate.Hour, lastDate.Minute, (int)value);
                    newValueCustomDate = date + new TimeSpan(nbSecondTicks);
                }
                else if (editedField is SecondFractionField)
                {
                    DateTime date = new DateTime(lastDate.Year, lastDate.Month, lastDate.Day, lastDate.Hour, lastDate.Minute, lastDate.Second);
                    // The typed fraction replaces the old sub-second part: MaxChars 3 and value
                    // 250 give 250 * 10^4 = 2,500,000 ticks, which is 0.25 s.
                    newValueCustomDate = date + new TimeSpan((int)value * (int)Math.Pow(10d, 7 - editedField.MaxChars));
                }
                else if (editedField is FrameField)
                {
                    DateTime date = new DateTime(lastDate.Year, lastDate.Month, lastDate.Day, lastDate.Hour, lastDate.Minute, lastDate.Second);
                    // The frame number becomes a time offset: frame 15 at 30 fps gives 15 / 30 *
                    // 10^7 = 5,000,000 ticks.
                    newValueCustomDate = date + new TimeSpan((long)((double)(int)value / ((FrameField)editedField).FramesPerSecond * TimeSpan.TicksPerSecond));
                }

                // Fields not listed above, such as static, AM/PM or era fields, leave this null,
                // and the method returns false.
                if (newValueCustomDate != null)
                {
                    // Handlers can cancel the change or replace NewValue; the accepted value still
                    // passes through the Value setter, which clamps it.
                    ValueChangingEventArgs ea = new ValueChangingEventArgs(newValueCustomDate);
                    ((DateTimePicker)this.OwnerEditor).OnValueChanging(this, ea);
                    if (ea.Cancel == false)
                    {
                        this.Value = ea.NewValue;
                        return true;
                    }
                }
                return false;
            }
            catch
            {
                // Any exception here, such as an invalid date or an owner that is not a
                // DateTimePicker, turns the edit into a refused one.
                return false;
            }
        }

        /// <summary>
        /// Offers the current time through the same cancellable ValueChanging path used for field
        /// edits.
        /// </summary>
        public override void GoHome()
        {
            ValueChangingEventArgs ea = new ValueChangingEventArgs(DateTime.Now);

            ((DateTimePicker)this.OwnerEditor).OnValueChanging(this, ea);
            if (ea.Cancel == false)
            {
               this.Value = ea.NewValue;
            }
      }

      #endregion

        #region Private Methods

        /// <summary>
        /// Rebuilds every field from customFormat and then refills them from Value.
        /// </summary>
        private void ParseFormat()
        {
            // The rebuild is bracketed by the owner's BeginUpdate/EndUpdate only when an owner is
            // attached.
            if (OwnerEditor != null)
            OwnerEditor.BeginUpdate();

            ClearFields();

            // Standard specifiers must be expanded first, because the regex only understands
            // custom tokens.
            string fmt = ExpandStandardFormat(this.customFormat);            

            // Find all such pattern in format
            Regex protectedRegex = new Regex("(?<litteral>\\\\.)|(?<staticString>'[^']*'|\"[^\"]*\")|(?<sepT>:)|(?<sepD>/)|(?<date>d{1,4}|M{1,4}|y{1,5}|g{1,2}|h{1,2}|H{1,2}|m{1,2}|s{1,2}|f{1,7}|F{1,7}|t{1,2}|z{1,3}|K|[vV]\\d+(?:\\.\\d+)?)");

            // Gets a list of matches against this regular expression.
            MatchCollection matches = protectedRegex.Matches(fmt);

            // staticString collects pending literal text, and source is the index just past the
            // previous match. Text between matches, such as spaces or commas, is literal and is
            // picked up from fmt using these two.
            string staticString = "";
            int source = 0;

            foreach (Match m in matches)
            {
                if (m.Groups["litteral"].Success)
                {
                    // An escaped character is added without its backslash and is not flushed yet,
                    // so it joins any literal text that follows.
                    if (m.Index > source)
                        staticString += fmt.Substring(source, m.Index - source);
                    staticString += m.Value[1];
                }
                else if (m.Groups["staticString"].Success)
                {
                    if (m.Index > source)
                        staticString += fmt.Substring(source, m.Index - source);
                    // The quote marks are removed, and the text between them becomes literal text.
                    staticString += m.Value.Substring(1, m.Value.Length - 2);
                }
                else if (m.Groups["sepT"].Success)
                {
                    // Any pending literal text is flushed as its own StaticField, so field order
                    // follows the format.
                    if (staticString.Length > 0 || m.Index > source)
                    {
                        staticString += fmt.Substring(source, m.Index - source);
                        AddField(new StaticField(staticString));
                        staticString = "";
                    }

                    // ':' becomes the culture's time separator in its own StaticField; '/' is
                    // handled the same way below with the date separator.
                    AddField(new StaticField(m.Value.Replace(new string(':', 1), CultureInfo.DateTimeFormat.TimeSeparator)));
                }
                else if (m.Groups["sepD"].Success)
                {
                    if (staticString.Length > 0 || m.Index > source)
                    {
                        staticString += fmt.Substring(source, m.Index - source);
                        AddField(new StaticField(staticString));
                        staticString = "";
                    }

                    AddField(new StaticField(m.Value.Replace(new string('/', 1), CultureInfo.DateTimeFormat.DateSeparator)));
                }
                else if (m.Groups["date"].Success)
                {
                    if (staticString.Length > 0 || m.Index > source)
                    {
                        staticString += fmt.Substring(source, m.Index - source);
                        AddField(new StaticField(staticString));
                        staticString = "";
                    }

                    // Each token becomes one field. For example, "HH:mm" gives HourField("%HH"), a
                    // separator StaticField, then MinuteField("mm").
                    if (m.Value == "h" || m.Value == "hh")
                    {
                        AddField(new HourField(m.Value));
                    } 
                    else if (m.Value == "H" || m.Value == "HH")
                    {
                        // Several single-letter and 24-hour tokens are passed with a leading '%',
                        // the form .NET uses to read a lone letter as a custom specifier.
                        AddField(new HourField("%"+m.Value));
                    }
                    else if (m.Value == "m")
                    {
                        AddField(new MinuteField(  "m"));
                    }
                    else if (m.Value == "mm")
                    {
                        AddField(new MinuteField("mm"));
                    }
                    else if (m.Value == "s")
                    {
                        AddField(new SecondField("s"));
                    }
                    else if (m.Value == "ss")
                    {
                        AddField(new SecondField("ss"));
                    }
                    else if (m.Value == "t")
                    {
                        AddField(new AmPmField("t"));
                    }
                    else if (m.Value == "tt")
                    {
                        AddField(new AmPmField(m.Value));
                    }
                    else if (m.Value == "z")
                    {
                        AddField(new TimeZoneField("z"));
                    }
                    else if (m.Value == "zz" || m.Value == "zzz")
                    {
                        AddField(new TimeZoneField(m.Value));
                    }
                    else if (m.Value == "f" || m.Value == "F")
                    {
                        AddField(new SecondFractionField("%"+m.Value));
                    }
                    else if (m.Value == "ff" || m.Value == "FF" || m.Value == "fff" || m.Value == "FFF" || m.Value == "ffff" || m.Value == "FFFF" ||
                        m.Value == "fffff" || m.Value == "FFFFF" || m.Value == "ffffff" || m.Value == "FFFFFF" || m.Value == "fffffff" || m.Value == "FFFFFFF")
                    {
                        AddField(new SecondFractionField(m.Value));
                    }
                    else if (m.Value == "d")
                    {
                        AddField(new DayOfMonthField("%" + m.Value));
                    }
                    else if (m.Value == "dd")
                    {
                        AddField(new DayOfMonthField(m.Value));
                    }
                    else if (m.Value == "ddd" || m.Value == "dddd")
                    {
                        AddField(new DayNameField(m.Value));
                    }
                    else if (m.Value == "K")
                    {
                        AddField(new DateKindField("%" + m.Value));
                    }
                    else if (m.Value == "M")
                    {
                        AddField(new MonthField("%" + m.Value));
                    }
                    else if (m.Value == "MM")
                    {
                        AddField(new MonthField(m.Value));
                    }
                    else if (m.Value == "MMM" || m.Value == "MMMM")
                    {
                        AddField(new MonthNameField(m.Value));
                    }
                    else if (m.Value == "y")
                    {
                        AddField(new YearField("%" + m.Value));
                    }
                    else if (m.Value == "yyy")
                    {
                        AddField(new YearField(m.Value));
                    }
                    else if (m.Value == "yy" || m.Value == "yyyy")
                    {
                        // Both "yy" and "yyyy" create a four-digit YearField.
                        AddField(new YearField("yyyy"));
                    }
                    else if (m.Value == "g" || m.Value == "gg")
                    {
                        // "g" and "gg" both map to the same era field.
                        AddField(new EraField("gg"));
                    }
                    else if (m.Value.Length > 1 && (m.Value[0] == 'v' || m.Value[0] == 'V'))
                    {
                        // The text after 'v' or 'V' is the frame rate: "v25" gives 25 and "V29.97"
                        // gives 29.97 frames per second.
                        AddField(new FrameField(m.Value, double.Parse(m.Value.Substring(1))));
                    }
                }

                // Moving source past this match means the next gap of literal text is measured
                // from here.
                source = m.Index + m.Length;
            }

            // The newly built fields start empty, so the current value is copied into them before
            // the owner redraws.
            UpdateFields();

            if (OwnerEditor != null)
                OwnerEditor.EndUpdate();
        }

        #endregion
    }
}
