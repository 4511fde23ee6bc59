using System;
using System.Drawing;
using System.Globalization;

namespace RenbeTra.SmartFieldPackEditor.DateTimePack
{
    /// <summary>
    /// Represents a month name field used in DateTimeFieldPack.
    /// The month is displayed with its full or abbreviated name.
    /// </summary>
    public class MonthNameField : DateTimeField, IEnumeratedField
    {
        // ------------------------------------------------------------------
        //										PUBLIC INTERFACE
        // ------------------------------------------------------------------
        #region Public Interface

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="customFormat">Custom format as defined by DateTime.Format</param>
        public MonthNameField(string customFormat)
			: base(FieldName, customFormat, 2, 1, 12)
        {
            
        }

        /// <summary>
        /// The static field name
        /// </summary>
        public static readonly string FieldName = "MonthName";

        #endregion
        // ------------------------------------------------------------------
        //										PUBLIC METHODS
        // ------------------------------------------------------------------
        #region Public Methods

        /// <summary>
        /// Gets the maximum space used by this field
        /// </summary>
        public override Size GetSize(Graphics graphics)
        {
            // Without fixed width the base sizing applies; the widest name is only needed so every
            // month takes the same space.
            if (!OwnerFieldPack.FixedWidth)
                return base.GetSize(graphics);

            // Calcul MaxSize
            if (MaxSize == Size.Empty)
            {
                // MaxSize is measured once and cached, so a culture or format change after the
                // first call keeps the old width.
                foreach (string value in GetValues())
                {
                    Size size = GetSize(graphics, value);

                    // Only width decides; the cached size is the one from the widest name.
                    if (MaxSize.Width < size.Width)
                        MaxSize = size;
                }
            }

            return MaxSize;
        }

        /// <summary>
        /// Return the possible values of this field.
        /// </summary>
        public string[] GetValues()
        {
            // The cast assumes the owner is a DateTimeFieldPack; any other owner leaves ci null
            // and the next line throws.
            CultureInfo ci = (OwnerFieldPack as DateTimeFieldPack).CultureInfo;
            // "MMM" selects abbreviated names, any other format the full ones. Both .NET arrays
            // have 13 entries, the last empty.
            if (CustomFormat == DateTimeFieldPack.CustomValueMMM)
                return ci.DateTimeFormat.AbbreviatedMonthNames;
            else
                return ci.DateTimeFormat.MonthNames;
        }

        /// <summary>
        /// Force a value for this field
        /// </summary>
        public void SetEnumeratedValue(string value)
        {
            // An unknown name gives IndexOf -1, so the value passed is 0, below this field's range
            // of 1 to 12.
            OwnerFieldPack.ComputeAndSetValueFromField(this, Array.IndexOf(GetValues(), value) + 1);
        }

        #endregion

        // ------------------------------------------------------------------
        //										OVERRIDING
        // ------------------------------------------------------------------
        #region Override

		/// <summary>
		/// Convert the value to display into a string
		/// </summary>
		public override string GetText(object value)
		{
            string[] values = GetValues();
            // Values are 1 to 12 and the names array is zero-based, so month 3 maps to index 2.
            return values[(int)value - 1];
		}

        /// <summary>
        /// Gets or sets the string value of the CustomField.
        /// </summary>
        public override string Text
        {
            get
            {
                if (EditionInProgress)
                {
                    string[] values = GetValues();
                    // While typing, the first buffer digit is the month; 0 gives -1, and the
                    // stored value is shown instead.
                    int n = EditionBuffer[0] - 1;
                    if (n >= 0)
                        return values[n];
                }

                return GetText(Value);
            }
        }

        #endregion
    }
}
