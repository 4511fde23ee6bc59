using System;
using System.Drawing;
using System.Windows.Forms;

namespace RenbeTra.SmartFieldPackEditor.Duration
{
	/// <summary>
	/// Represents a time span precision field
	/// </summary>
	public class TimeSpanPrecisionField : TimeSpanField
	{
		#region Members
        public static readonly string FieldName = "PRECISION";

        bool fisFraction;
        int stepDigitCount = -1, steppedValue = -1;
		#endregion

		#region Constructors

        /// <summary>
        /// Creates a new SmartEditor TimeSpanPrecision field assigned to the SmartFieldPack TimeSpanPrecisionField field pack
        /// </summary>
        /// <param name="customFormat">The desired field format</param>
        /// <param name="isFraction">True to increment/decrement fraction</param>
        public TimeSpanPrecisionField(string customFormat, bool isFraction)
            : base(FieldName, customFormat, customFormat.Length,
                   // Unfortunately Double.Epsilon is not a correct multiple of 10.
                   // So we cannot use Math.Pow(10, UsedChars) - Double.Epsilon instead of Math.Pow(10, UsedChars) - 1
                   // that's why we have to convert the result in int
                   0, (int)(Math.Pow(10, customFormat.Length) - 1))
        {
            fisFraction = isFraction;
        }
		#endregion

		#region Public properties
        /// <summary>
        /// Gets a boolean that indicates is the value arg is a fraction
        /// </summary>
		public bool IsFraction { get { return fisFraction; } }
        /// <summary>
        /// Gets the horizontal text alignment
        /// </summary>
        public override Field.TextAlignments TextAlignment
        {
            // Fractions are left-aligned because they read as digits after the decimal point.
            get { return IsFraction ? Field.TextAlignments.Left : Field.TextAlignments.Right; }
        }
        #endregion
        
        #region Public methods
        /// <summary>
        /// Gets the pixel size that will be taken by the field when it will be drawn
        /// </summary>
        /// <param name="graphics">Graphics object that can be used to compute the size</param>
        /// <returns>Pixel size of the field</returns>
        public override Size GetSize(Graphics graphics)
        {
            // For 'f' and 't' the width is measured once on a string of zeros, so the field does
            // not change width as its digits change.
            if (CustomFormat[0] == 'f' || CustomFormat[0] == 't')
            {
                if (MaxSize == Size.Empty) MaxSize = GetSize(graphics, new string('0', MaxChars)); 
                return MaxSize;
            }
            return base.GetSize(graphics);
        }
        /// <summary>
        /// Gets the text displayed for a value
        /// </summary>
        /// <param name="value">Value for which text representation is desired</param>
        /// <returns>Text representation of a value (can differ of the user value in case of a SmartPack picture field)</returns>
        public override string GetText(object value)
        {
            // T = ticks field = TimeSpan format
            if (CustomFormat[0] == 'T') return value.ToString();
            // F = for Format = 00.0000-like format
            if (CustomFormat[0] == 'F')
            {
                // While stepping, the value is shown padded to the digit count of the first step,
                // so "05" stays "05" and is not trimmed to "5".
                if (stepDigitCount != -1)
                    return steppedValue.ToString(new string('0', stepDigitCount));
                // Zero is special-cased because trimming trailing zeros from "0000" would leave an
                // empty string.
                if ((int)value == 0) return "0";
                string str = "{0:" + new string('0', MaxChars) + "}";
                // The value is padded to full width and trailing zeros are trimmed, so 2500 with 4
                // digits shows as "25", the digits after the decimal point.
                return string.Format(str, (int)value).TrimEnd('0');
            }
            // For other formats (t & f)
            {
                string str = "{0:" + new string('0', MaxChars) + "}";
                return string.Format(str, (int)value);
            }
        }
        /// <summary>
        /// Parses a string representation and find the associated value
        /// </summary>
        /// <param name="str">String representation of a value</param>
        /// <returns>Internal value (can differ of the user value in case of a SmartPack picture field)</returns>
        public override int Parse(string str)
        {
            // Short input is padded on the right: "25" with MaxChars 4 parses as 25 * 100 = 2500,
            // which matches how GetText trims.
            if (CustomFormat[0] == 'F') return int.Parse(str) * (int)Math.Pow(10, MaxChars - str.Length);
            return base.Parse(str);
        }
        /// <summary>
        /// Returns the text representation of the field
        /// </summary>
        /// <value>String which represents a text</value>
        public override string Text
        {
            get
            {
                if (EditionInProgress) return base.Text;
                return GetText(Value);
            }
        }
        /// <summary>
        /// Increments the field like when the user want to increment field (ie : by pressing the + key or the Up cursor key)
        /// </summary>
        /// <remarks>Also the field should compute the value and call OwnerField.ComputeAndSetValueFromField if precision == max</remarks>
        public override void Increment()
        {
            if (((TimeSpanFieldPack)OwnerFieldPack).ChangeValueAtFieldBounds)
            {
                if ((int)Value == MaxValue)
                {
                    TimeSpan ts = (TimeSpan)OwnerFieldPack.Value;
                    // Rebuilding from whole seconds drops the sub-second part, so stepping past
                    // the maximum lands on the next second with the field at zero, e.g.
                    // 00:00:05.999 becomes 00:00:06.000.
                    ts = new TimeSpan(ts.Days, ts.Hours, ts.Minutes, ts.Seconds + 1);
                    OwnerFieldPack.Value = ts;
                    return;
                }
            }
            if (CustomFormat[0] == 'f')
            {
                int iValue = int.Parse(Text) + 1;
                // Increment wraps from the maximum back to the minimum when no carry into the
                // seconds took place.
                if (iValue == MaxValue + 1) iValue = MinValue;
                bool s = OwnerFieldPack.ComputeAndSetValueFromField(this, iValue);
            }
            else if (CustomFormat[0] == 'F')
            {
                // The factor scales the typed digits up to the full width. With MaxChars 4 and
                // text "25", it is 100, so each step moves the stored value by 100 (2500 -> 2600).
                double dFactor = Math.Pow(10, MaxChars - Text.Length);
                int iValue;
                // Si value atteint le max, on repasse à min
                if (Value.Equals((int)(MaxValue / dFactor) * (int)dFactor) ||
                    OwnerFieldPack.Value.Equals(OwnerFieldPack.MaxValue)) iValue = (int)(MinValue / dFactor);
                else
                {
                    // During a run of steps the count kept from earlier is used, not Text, since
                    // trailing zeros are trimmed from the text and its length would change the
                    // factor.
                    if (stepDigitCount != -1) iValue = steppedValue + 1;
                    else iValue = int.Parse(Text) + 1;
                }
                // The digit count is fixed on the first step so the following steps keep the same
                // width and factor until a key press or deselection clears it.
                if (stepDigitCount == -1) stepDigitCount = Text.Length;
                steppedValue = iValue;
                iValue = iValue * (int)dFactor;
                bool s = OwnerFieldPack.ComputeAndSetValueFromField(this, iValue);
                // The pack may clamp or reject the value; the count in edition is then re-derived
                // from the stored value and the editor is repainted.
                if ((int)Value != iValue)
                {
                    steppedValue = (int)((int)Value / dFactor);
                    OwnerFieldPack.OwnerEditor.Invalidate();
                }
            }
            else
                base.Increment();
        }
        /// <summary>
        /// Decrements the field like when the user want to decrement field (ie : by pressing the - key or the Down cursor key)
        /// </summary>
        /// <remarks>Also the field should compute the value and call OwnerField.ComputeAndSetValueFromField if precision == max</remarks>
        public override void Decrement()
        {
            if (((TimeSpanFieldPack)OwnerFieldPack).ChangeValueAtFieldBounds)
            {
                if ((int)Value == MinValue)
                {
                    // One step equals one unit of the last digit, in ticks: 10^(7 - MaxChars), so
                    // 3 digits give 10^4 ticks (1 ms). The carry only happens when the span is
                    // longer than one step, so it never goes below zero.
                    if ((TimeSpan)OwnerFieldPack.Value > new TimeSpan((long)Math.Pow(10, 7 - MaxChars)))
                    {
                        TimeSpan ts = (TimeSpan)OwnerFieldPack.Value;
                        // Dropping the fraction and subtracting one step lands on the top of the
                        // previous second, e.g. 00:00:06.000 becomes 00:00:05.999 with 3 digits.
                        ts = new TimeSpan(ts.Days, ts.Hours, ts.Minutes, ts.Seconds) - new TimeSpan((long)Math.Pow(10, 7 - MaxChars));
                        OwnerFieldPack.Value = ts;
                        return;
                    }
                }
            }
            if (CustomFormat[0] == 'f')
            {
                int iValue = int.Parse(Text) - 1;
                // Decrement wraps from the minimum up to the maximum.
                if (iValue == MinValue - 1) iValue = MaxValue;
                bool s = OwnerFieldPack.ComputeAndSetValueFromField(this, iValue);
            }
            else if (CustomFormat[0] == 'F')
            {
                double dFactor = Math.Pow(10, MaxChars - Text.Length);
                int iValue;
                // Si value atteint le min, on repasse à max
                if (Value.Equals(MinValue))
                    iValue = (int)(MaxValue / dFactor);
                else
                {
                    if (stepDigitCount != -1) iValue = steppedValue - 1;
                    else iValue = int.Parse(Text) - 1;
                }
                if (stepDigitCount == -1) stepDigitCount = Text.Length;
                steppedValue = iValue;
                iValue = iValue * (int)dFactor;
                OwnerFieldPack.ComputeAndSetValueFromField(this, iValue);
                // Same handling as in Increment when the pack stores a value other than the one
                // asked for.
                if ((int)Value != iValue)
                {
                    steppedValue = (int)((int)Value / dFactor);
                    OwnerFieldPack.OwnerEditor.Invalidate();
                }
            }
            else
                base.Decrement();
        }
        /// <summary>
        /// Notification that field has been deselected
        /// </summary>
        /// <remarks>Should reset the current edition</remarks>
        public override void OnDeselect()
        {
            // Leaving the field ends the stepping run, so the next step reads its digit count from
            // Text again.
            stepDigitCount = -1;
            base.OnDeselect();
        }
        /// <summary>
        /// Handles a key pressed while the cell is selected
        /// </summary>
        /// <param name="e">Event arguments (and also used to set focus on another cell next to the actual hit of pressed keys, using the event's Handled property set to true)</param>
        /// <param name="outOfEdition">Set to true to exit the edition phase for the current field pack</param>
        public override void OnKeyPress(KeyPressEventArgs e, out bool outOfEdition)
        {
            // Typing ends the stepping run so that typed digits replace the stepped value.
            stepDigitCount = -1;
            base.OnKeyPress(e, out outOfEdition);
        }
        #endregion

        #region Protected methods
        /// <summary>
        /// Commits the changes after a key press has been hit
        /// </summary>
        protected override void CommitChanges()
        {
            if (IsFraction)
            {
                // Digits typed so far are scaled to full precision: typing "5" into a 3-digit
                // fraction gives 5 * 10^(3 - 1) = 500.
                bool s = OwnerFieldPack.ComputeAndSetValueFromField(this,
                                    (ValueCurrentlyInEdition * (int)Math.Pow(10, MaxChars - CurrentTypePos)));
            }
            else
            {
                bool s = OwnerFieldPack.ComputeAndSetValueFromField(this, ValueCurrentlyInEdition);
            }
            base.EditionInProgress = false;
        }
        #endregion
    }
}
