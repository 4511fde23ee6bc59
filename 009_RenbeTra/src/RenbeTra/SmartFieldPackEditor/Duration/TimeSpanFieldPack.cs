/*
 * Edits a TimeSpan as a row of fields built from a custom format string. RecreateFields turns the
 * format into static text fields and numeric unit fields, then caps the most significant unit from
 * MaxValue; it reruns whenever CustomFormat or OwnerEditor is set. The Value setter clamps to
 * MinValue/MaxValue, and UpdateFields splits the span into per-field numbers. A field edit comes
 * back through ComputeAndSetValueFromField, which rebuilds a TimeSpan from the edited number plus
 * the current value and assigns it to Value. Parse reads a string by walking a temporary pack's
 * fields in order.
 */
using System;
using System.Text.RegularExpressions;


namespace RenbeTra.SmartFieldPackEditor.Duration
{
    public class TimeSpanFieldPack : FieldPack
    {
        /// <summary>
        /// Digit count of the last f/F or t/T token, which ComputeAndSetValueFromField uses to
        /// scale a precision number to ticks.
        /// </summary>
        private int TimeSpanPrecisionFieldMaximumLength;
        private bool m_ChangeValueAtFieldBounds = false;

        private NumericField m_DayField;
        private NumericField m_HourField;
        private NumericField m_MinuteField;
        private NumericField m_SecondField;
        private NumericField m_PrecisionField;
        private NumericField m_FramesField;

        private string m_CustomFormat;

        /// <summary>
        /// The held TimeSpan, or null while the pack is empty.
        /// </summary>
        private Object m_Value;


        public static readonly string FieldPackName = "TimeSpan";
        public static readonly string StaticFieldNameDays = "DaysStatic";
        public static readonly string StaticFieldNameHours = "HoursStatic";
        public static readonly string StaticFieldNameMinutes = "MinutesStatic";
        public static readonly string StaticFieldNameSeconds = "SecondsStatic";
        public static readonly string StaticFieldNamePrecision = "PrecisionStatic";
        public static readonly string StaticFieldNameFrames = "FramesStatic";
        public static readonly string StaticFieldNameLeading = "LeadingStatic";


        public TimeSpanFieldPack(string customFormat)
        {
            PreviousValue = TimeSpan.Zero;

            Name = FieldPackName;
            FixedWidth = false;

            // Assigning CustomFormat builds the field list.
            CustomFormat = customFormat;
        }

        public TimeSpanFieldPack(string customFormat, TimeSpan minValue, TimeSpan maxValue)
        {
            PreviousValue = TimeSpan.Zero;

            Name = FieldPackName;
            FixedWidth = false;

            MinValue = minValue;
            MaxValue = maxValue;
            // The limits are set before CustomFormat because the rebuild triggered by its setter
            // reads MaxValue to cap the leading field.
            CustomFormat = customFormat;
        }

        public event EventHandler CustomFormatChanged;

        public bool ChangeValueAtFieldBounds
        {
            get { return m_ChangeValueAtFieldBounds; }
            set { m_ChangeValueAtFieldBounds = value; }
        }

        public override FieldPackEditor OwnerEditor
        {
            get { return base.OwnerEditor; }
            // A new editor triggers a rebuild, which brackets the field changes in that editor's
            // BeginUpdate/EndUpdate.
            set { base.OwnerEditor = value; RecreateFields(); }
        }

        // ********************

        public bool HourIsMostSignificantField
        {
            // A unit is most significant when the next larger unit has no field, so it carries the
            // whole total instead of wrapping. Only that one larger unit is checked: a format with
            // days and minutes but no hours makes minutes most significant.
            get { return (m_DayField == null && m_HourField != null); }
        }

        public bool MinuteIsMostSignificantField
        {
            get { return (m_HourField == null && m_MinuteField != null); }
        }

        public bool SecondIsMostSignificantField
        {
            get { return (m_MinuteField == null && m_SecondField != null); }
        }

        public bool PrecisionIsMostSignificantField
        {
            get { return (m_SecondField == null && m_PrecisionField != null); }
        }

        // ********************

        public void RecreateFields()
        {
            // Clears these references so the most-significant checks see only the new format's
            // fields.
            m_DayField = null;
            m_HourField = null;
            m_MinuteField = null;
            m_SecondField = null;
            m_PrecisionField = null;

            if (OwnerEditor != null)
                OwnerEditor.BeginUpdate();

            ClearFields();

            // A backslash-escaped char and quoted text become literal text, ':' becomes the
            // culture's time separator, and runs of unit letters become numeric fields. V/v
            // followed by a number gives a frames field at that rate, and characters matched by
            // none of these are kept as literal text. For example, "hh:mm" yields an hour field, a
            // separator field and a minute field.
            Regex re = new Regex(
                @"(?<escapedChar>\\.)|(?<qscString>'[^']*'|""[^""]*"")|(?<qssString>:)|(?<dayChar>d+|D+|f+|F+|H*h+|H+|M+|m+|s+|S+|t+|T+|[Vv]\d+(?:\.\d+)?|z+)");
            MatchCollection matches = re.Matches(m_CustomFormat);
            
            // Literal text waiting to be emitted as one StaticField ahead of the next ':' or unit
            // token.
            string leadingStaticFieldString = "";
            int lastMatchEnd = 0;
            // Name for the next emitted literal field, recording which numeric field precedes it;
            // the first one gets the leading name.
            string nextNumericFieldStaticFieldBefore = StaticFieldNameLeading;

            foreach (Match m in matches)
            {
                if (m.Groups["escapedChar"].Success)
                {
                    // Unmatched text between the previous token and this one is kept ahead of the
                    // escaped char.
                    if (m.Index > lastMatchEnd)
                        leadingStaticFieldString += m_CustomFormat.Substring(lastMatchEnd, m.Index - lastMatchEnd);
                    leadingStaticFieldString += m.Value[1];
                }
                else if (m.Groups["qscString"].Success)
                {
                    if (m.Index > lastMatchEnd)
                        leadingStaticFieldString += m_CustomFormat.Substring(lastMatchEnd, m.Index - lastMatchEnd);
                    // Strips the quotes and keeps only the inner text.
                    leadingStaticFieldString += m.Value.Substring(1, m.Value.Length - 2);
                }
                else if (m.Groups["qssString"].Success)
                {
                    // Pending literal text, including any gap before this token, is flushed as its
                    // own named field before the separator.
                    if (leadingStaticFieldString.Length > 0 || m.Index > lastMatchEnd)
                    {
                        // las previous matched char is not treated as a valid format characters : consider it as a static char
                        leadingStaticFieldString += m_CustomFormat.Substring(lastMatchEnd, m.Index - lastMatchEnd);

                        AddField(new StaticField(leadingStaticFieldString, nextNumericFieldStaticFieldBefore));
                        nextNumericFieldStaticFieldBefore = "";
                        leadingStaticFieldString = "";
                    }

                    // The separator field gets no name argument and leaves the pending name
                    // unchanged, so a literal after it still takes the name of the preceding
                    // numeric field.
                    AddField(new StaticField(m.Value.Replace(":", CultureInfo.DateTimeFormat.TimeSeparator)));
                }
                else if (m.Groups["dayChar"].Success)
                {
                    if (leadingStaticFieldString.Length > 0 || m.Index > lastMatchEnd)
                    {
                        // las previous matched char is not treated as a valid format characters : consider it as a static char
                        leadingStaticFieldString += m_CustomFormat.Substring(lastMatchEnd, m.Index - lastMatchEnd);

                        AddField(new StaticField(leadingStaticFieldString, nextNumericFieldStaticFieldBefore));
                        nextNumericFieldStaticFieldBefore = "";
                        leadingStaticFieldString = "";
                    }

                    if (m.Value.Length <= 0)
                        continue;

                    // The first letter picks the unit, and the whole token, such as "hh", goes to
                    // the field.
                    if (m.Value[0] == 'H' || m.Value[0] == 'h')
                    {
                        m_HourField = new TimeSpanHourField(m.Value);
                        AddField(m_HourField);
                        nextNumericFieldStaticFieldBefore = StaticFieldNameHours;
                    }
                    else if (m.Value[0] == 'm' || m.Value[0] == 'M')
                    {
                        m_MinuteField = new TimeSpanMinuteField(m.Value);
                        AddField(m_MinuteField);
                        nextNumericFieldStaticFieldBefore = StaticFieldNameMinutes;
                    }
                    else if (m.Value[0] == 's' || m.Value[0] == 'S')
                    {
                        m_SecondField = new TimeSpanSecondField(m.Value);
                        AddField(m_SecondField);
                        // A seconds field records the precision name, the same name a precision
                        // field records.
                        nextNumericFieldStaticFieldBefore = StaticFieldNamePrecision;
                    }
                    else if (m.Value[0] == 'd' || m.Value[0] == 'D')
                    {
                        m_DayField = new TimeSpanDayField(m.Value);
                        AddField(m_DayField);
                        nextNumericFieldStaticFieldBefore = StaticFieldNameDays;
                    }
                    else if (m.Value[0] == 'f' || m.Value[0] == 'F')
                    {
                        TimeSpanPrecisionFieldMaximumLength = m.Value.Length;
                        // f/F and t/T both create a precision field; the two differ only in the
                        // flag passed.
                        m_PrecisionField = new TimeSpanPrecisionField(m.Value, true);
                        AddField(m_PrecisionField);
                        nextNumericFieldStaticFieldBefore = StaticFieldNamePrecision;
                    }
                    else if (m.Value[0] == 't' || m.Value[0] == 'T')
                    {
                        TimeSpanPrecisionFieldMaximumLength = m.Value.Length;
                        m_PrecisionField = new TimeSpanPrecisionField(m.Value, false);
                        AddField(m_PrecisionField);
                        nextNumericFieldStaticFieldBefore = StaticFieldNamePrecision;
                    }
                    else if (m.Value[0] == 'v' || m.Value[0] == 'V')
                    {
                        // The number after V/v is the frame rate, so "V25" gives 25 frames per
                        // second. It is parsed with the current culture's number format.
                        double systemFramesPerSecond = double.Parse(m.Value.Substring(1));
                        m_FramesField = new TimeSpanFrameField(m.Value, systemFramesPerSecond);
                        AddField(m_FramesField);
                        nextNumericFieldStaticFieldBefore = StaticFieldNameFrames;
                    }
                }

                // Marks where the next gap of unmatched text starts.
                lastMatchEnd = m.Index + m.Length;
            }

            // Only the most significant field is capped, at the whole total of MaxValue in its
            // unit, and its width is set to that total's digit count. For example, MaxValue
            // 4.03:00:00 with hours leading gives MaxValue 99 and MaxChars 2.
            if (MaxValue != null)
            {
                TimeSpan max = (TimeSpan)MaxValue;
                if (HourIsMostSignificantField)
                {
                    m_HourField.MaxValue = (int)max.TotalHours;
                    m_HourField.MaxChars = ((int)max.TotalHours).ToString().Length;
                }
                else if (MinuteIsMostSignificantField)
                {
                    m_MinuteField.MaxValue = (int)max.TotalMinutes;
                    m_MinuteField.MaxChars = ((int)max.TotalMinutes).ToString().Length;
                }
                else if (SecondIsMostSignificantField)
                {
                    m_SecondField.MaxValue = (int)max.TotalSeconds;
                    m_SecondField.MaxChars = ((int)max.TotalSeconds).ToString().Length;
                }
                else if (PrecisionIsMostSignificantField)
                {
                    // Precision leads only when there is no seconds field; it is capped at
                    // MaxValue's total ticks and its width is left unchanged.
                    m_PrecisionField.MaxValue = (int)max.Ticks;
                }
                else if (m_DayField != null)
                {
                    // A format with none of these fields, such as frames alone, gets no limit.
                    m_DayField.MaxValue = (int)max.TotalDays;
                    m_DayField.MaxChars = ((int)max.TotalDays).ToString().Length;
                }
            }

            // Pushes the current value into the freshly built fields.
            UpdateFields();

            if (OwnerEditor != null)
                OwnerEditor.EndUpdate();
        }

        public string CustomFormat
        {
            get
            {
                return m_CustomFormat;
            }
            set
            {
                m_CustomFormat = value;

                RecreateFields();

                // Listeners hear of the new format only after the fields have been rebuilt.
                if (CustomFormatChanged != null)
                    CustomFormatChanged(this, EventArgs.Empty);
            }
        }

        public override Object Value
        {
            get
            {
                return m_Value;
            }
            set
            {
                // BeginValueSet/EndValueSet bracket every path, including the paths that change
                // nothing.
                BeginValueSet();

                if (m_Value == null && value == null)
                {
                }
                else if (m_Value == null || !m_Value.Equals(value))
                {
                    Object previousValue = m_Value;

                    // Only a boxed TimeSpan is accepted; null, DBNull or any other type empties
                    // the pack.
                    if (value != null && value != DBNull.Value && value.GetType() == typeof(TimeSpan))
                    {
                        TimeSpan ts = (TimeSpan)value;
                        // Clamps to the limits, checking MaxValue first: with MaxValue 10:00:00,
                        // setting 12:00:00 stores 10:00:00.
                        if (MaxValue != null && ts > (TimeSpan)MaxValue)
                        {
                            m_Value = (TimeSpan)MaxValue;
                        }
                        else if (MinValue != null && ts < (TimeSpan)MinValue)
                        {
                            m_Value = (TimeSpan)MinValue;
                        }
                        else
                            m_Value = ts;

                        IsNull = false;
                    }
                    else
                    {
                        ResetEmptyFieldPack();

                        m_Value = null;

                        IsNull = true;
                    }

                    // Fields are refreshed when the pack is empty or when the stored value
                    // actually moved. A value clamped back to what was already held does nothing
                    // here.
                    if (IsNull ||
                        m_Value == null && previousValue != null ||
                        m_Value != null && previousValue == null ||
                        !m_Value.Equals(previousValue))
                    {
                        UpdateFields();
                    }

                    // The base pack is told only of a real change between null and a value, or
                    // between two different values.
                    if (m_Value != null && previousValue == null ||
                        m_Value == null && previousValue != null ||
                        (m_Value != null && !m_Value.Equals(previousValue)))
                    {
                        base.Value = m_Value;
                    }
                }

                EndValueSet();
            }
        }

        protected override void UpdateFields()
        {
            BeginUpdateFields();

            // An empty pack leaves the fields as they are.
            if (IsNull)
            {
                ;
            }
            else
            {
                TimeSpan ts = (TimeSpan)m_Value;

                // Each field is matched by its name; static fields match none of the names and
                // keep their text.
                foreach (Field f in this)
                {
                    if (f.Name == TimeSpanDayField.FieldName)
                    {
                        // No larger unit exists above days, so the field shows the whole day
                        // count.
                        f.Value = ts.Days;
                    }
                    else if (f.Name == TimeSpanHourField.FieldName)
                    {
                        // For example, 1.03:00:00 shows 27 without a day field and 3 with one.
                        if (HourIsMostSignificantField)
                            f.Value = (int)ts.TotalHours;
                        else
                            f.Value = ts.Hours;
                    }
                    else if (f.Name == TimeSpanMinuteField.FieldName)
                    {
                        if (MinuteIsMostSignificantField)
                            f.Value = (int)ts.TotalMinutes;
                        else
                            f.Value = ts.Minutes;
                    }
                    else if (f.Name == TimeSpanSecondField.FieldName)
                    {
                        if (SecondIsMostSignificantField)
                            f.Value = (int)ts.TotalSeconds;
                        else
                            f.Value = ts.Seconds;
                    }
                    else if (f.Name == TimeSpanPrecisionField.FieldName)
                    {
                        TimeSpanPrecisionField tspf = f as TimeSpanPrecisionField;

                        // Sub-second ticks are scaled to the field's digit count: 0.1234567 s is
                        // 1234567 ticks, and with MaxChars 3 that value divided by 10^4 truncates
                        // to 123.
                        long ticksInCurrentDay = ts.Ticks % TimeSpan.TicksPerDay;
                        int ticksInCurrentSecond = (int)(ticksInCurrentDay % TimeSpan.TicksPerSecond);

                        f.Value =
                            (int)((decimal)ticksInCurrentSecond /
                            (decimal)Math.Pow(10.0, (double)(7 - tspf.MaxChars)));
                    }
                    else if (f.Name == TimeSpanFrameField.FieldName)
                    {
                        TimeSpanFrameField fms = f as TimeSpanFrameField;

                        // Sub-second ticks become a frame number: 0.5 s at 25 frames per second
                        // gives 5000000*25/10000000 = 12.5, which Math.Round's default to-even
                        // rounding makes 12.
                        long ticksInCurrentDay = ts.Ticks % TimeSpan.TicksPerDay;
                        int ticksInCurrentSecond = (int)(ticksInCurrentDay % TimeSpan.TicksPerSecond);

                        f.Value =
                            (int)Math.Round((double)ticksInCurrentSecond *
                            (double)fms.FramesPerSecond / (double)TimeSpan.TicksPerSecond);
                    }
                }
            }

            EndUpdateFields();
        }

        public override bool ComputeAndSetValueFromField(Field editedField, Object value)
        {
            // Without a held value there is nothing to combine the edit with, so the edit is
            // refused.
            if (m_Value == null)
                return false;

            TimeSpan ts = (TimeSpan)m_Value;
            // Every whole-unit edit below carries these sub-second ticks over unchanged.
            long ticksInCurrentDay = ts.Ticks % TimeSpan.TicksPerDay;
            int ticksInCurrentSecond = (int)(ticksInCurrentDay % TimeSpan.TicksPerSecond);

            try
            {
                // Each branch assigns Value, so the result is clamped to the limits and the fields
                // are refreshed.
                if (editedField is TimeSpanFrameField)
                {
                    // A frame edit keeps the whole seconds and replaces all sub-second ticks: 12
                    // frames at 25 per second adds 12/25 s = 4800000 ticks.
                    TimeSpan wholeSeconds = new TimeSpan(ts.Days, ts.Hours, ts.Minutes, ts.Seconds);

                    Value = wholeSeconds + new TimeSpan((long)((int)value /
                        (editedField as TimeSpanFrameField).FramesPerSecond
                        * TimeSpan.TicksPerSecond));
                }
                else if (editedField is TimeSpanPrecisionField)
                {
                    // For example, 123 with a three-digit precision token adds 123*10^4 ticks,
                    // which is 0.123 s.
                    TimeSpan wholeSeconds = new TimeSpan(ts.Days, ts.Hours, ts.Minutes, ts.Seconds);
                    Value = wholeSeconds + TimeSpan.FromTicks(
                        (int)value * (long)Math.Pow(10.0, (double)(7 - TimeSpanPrecisionFieldMaximumLength)));
                }
                else if (editedField is TimeSpanSecondField)
                {
                    // A leading unit's number is the full total, so the larger units are rebuilt
                    // from it: 90 as leading seconds gives 00:01:30 plus the kept sub-second
                    // ticks.
                    if (SecondIsMostSignificantField)
                        Value = new TimeSpan(0, 0, (int)value) +
                            TimeSpan.FromTicks(ticksInCurrentSecond);
                    else
                        Value = new TimeSpan(ts.Days, ts.Hours, ts.Minutes, (int)value) +
                            TimeSpan.FromTicks(ticksInCurrentSecond);
                }
                else if (editedField is TimeSpanMinuteField)
                {
                    // With minutes leading, hours come from the minute total alone: 90 gives 01:30
                    // plus the current seconds.
                    if (MinuteIsMostSignificantField)
                        Value = new TimeSpan(0, (int)value, ts.Seconds) +
                            TimeSpan.FromTicks(ticksInCurrentSecond);
                    else
                        Value = new TimeSpan(ts.Days, ts.Hours, (int)value, ts.Seconds) +
                            TimeSpan.FromTicks(ticksInCurrentSecond);
                }
                else if (editedField is TimeSpanHourField)
                {
                    // With hours leading, days come from the hour total: 27 gives 1.03:00 plus the
                    // current minutes and seconds.
                    if (HourIsMostSignificantField)
                        Value = new TimeSpan((int)value, ts.Minutes, ts.Seconds) +
                            TimeSpan.FromTicks(ticksInCurrentSecond);
                    else
                        Value = new TimeSpan(ts.Days, (int)value, ts.Minutes, ts.Seconds) +
                            TimeSpan.FromTicks(ticksInCurrentSecond);
                }
                else if (editedField is TimeSpanDayField)
                {
                    // A day edit keeps all smaller units.
                    Value = new TimeSpan((int)value, ts.Hours, ts.Minutes, ts.Seconds) +
                        TimeSpan.FromTicks(ticksInCurrentSecond);
                }
            }
            catch 
            {
                // A failed cast or an out-of-range TimeSpan construction reports the edit as
                // refused instead of throwing.
                return false;
            }

            return true;
        }

        public override void GoHome()
        {
            // A null MinValue empties the pack through the Value setter.
            Value = MinValue;
        }

        public TimeSpan Parse(string str)
        {
            try
            {

                // A scratch pack with the same format and limits, started at zero so its compute
                // calls have a value to build on. A null limit fails the cast to TimeSpan and ends
                // as a FormatException.
                TimeSpanFieldPack fp = new TimeSpanFieldPack(CustomFormat,
                    (TimeSpan)MinValue, (TimeSpan)MaxValue);
                fp.Value = TimeSpan.Zero;

                foreach (Field field in fp)
                {
                    // Static text must appear literally at the start of the remaining input, and
                    // it is then consumed.
                    if (field is StaticField)
                    {
                        string staticStr = field.Value as string;
                        if (!str.Substring(0, staticStr.Length).Equals(staticStr))
                        {
                            throw new FormatException("String was not recognized as a valid TimeSpan.");
                        }

                        str = str.Substring(staticStr.Length);
                    }
                    else if (field is NumericField)
                    {
                        // A numeric field takes a digit run with an optional decimal point and
                        // converts it with the field's own Parse. The number then rebuilds the
                        // scratch value like a typed edit.
                        Regex re = new Regex(@"\d*\.?\d+");
                        Match match = re.Match(str);
                        if (!match.Success)
                            throw new FormatException("String was not recognized as a valid TimeSpan.");

                        str = str.Substring(match.Value.Length);

                        fp.ComputeAndSetValueFromField(field, (field as NumericField).Parse(match.Value));
                    }

                    // Input that ends early leaves the remaining fields at zero.
                    if (str.Length == 0)
                        break;
                }

                return (TimeSpan)fp.Value;
            }
            catch
            {
                // Every failure, including the mismatches thrown above, surfaces as this same
                // FormatException.
                throw new FormatException("String was not recognized as a valid TimeSpan.");
            }
        }

    }
}
