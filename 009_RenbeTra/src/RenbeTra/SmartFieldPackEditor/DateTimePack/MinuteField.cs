using System;
using System.Drawing;

namespace RenbeTra.SmartFieldPackEditor.DateTimePack
{
    /// <summary>
    /// Represents a numeric field used in DateTimeFieldPack.
    /// This type of field support only number.
    /// </summary>
    public class MinuteField : DateTimeField
    {
        // ------------------------------------------------------------------
        //										PUBLIC INTERFACE
        // ------------------------------------------------------------------
        #region Public Interface

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="customFormat">Custom format as defined by DateTime.Format</param>
        public MinuteField(string customFormat)
			: base(FieldName, customFormat, 2, 0, 59)
        {
            
        }

        /// <summary>
        /// The static field name
        /// </summary>
        public static readonly string FieldName = "Minute";

        #endregion

        // ------------------------------------------------------------------
        //										OVERRIDING
        // ------------------------------------------------------------------
        #region Override

        /// <summary>
        /// Gets the maximum space used by this field
        /// </summary>
        public override Size GetSize(Graphics graphics)
        {
            // A leading '%' marks the single-character form, which takes no zero padding, so width
            // is reserved for two digits.
            if (OwnerFieldPack.FixedWidth && CustomFormat[0] == '%')
            {
                // Calcul MaxSize
                if (MaxSize == Size.Empty && CustomFormat[0] == '%')
                    MaxSize = GetSize(graphics, "XX");

                // "XX" stands in for the widest two-character value and is measured once and
                // cached.
                return MaxSize;
            }

            return base.GetSize(graphics);
        }

        public override Field.TextAlignments TextAlignment
        {
            get
            {
                // Right alignment keeps unpadded one-digit minutes lined up with two-digit ones
                // within the fixed width.
                if (OwnerFieldPack.FixedWidth && CustomFormat[0] == '%')
                    return TextAlignments.Right;
                else
                    return base.TextAlignment;
            }
        }

        public override string GetText(object value)
        {
            // Without '%' minutes below 10 get a leading zero, e.g. 5 becomes "05"; the value must
            // be a boxed int.
            if (CustomFormat[0] == '%' || (int)value >= 10)
                return value.ToString();
            else
                return String.Format("0{0}", value);
        }

        /// <summary>
        /// Gets or sets the string value of the CustomField.
        /// </summary>
        public override string Text
        {
            get
            {
                // During editing the base text shows the typed digits instead of the formatted
                // value.
                if (EditionInProgress)
                    return base.Text;
                else
                    return GetText(Value);
            }
        }

        #endregion
    }
}
