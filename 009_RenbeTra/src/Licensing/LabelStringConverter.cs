/*
 * Maps between display text and property values, with every string read from StringTable by its
 * key. ConvertFrom turns display text into a value, ConvertTo turns a value back into display
 * text, and GetStandardValues supplies the value list that a designer shows as a dropdown. Some
 * display strings have more than one matching value, so a round trip through ConvertTo and
 * ConvertFrom can return a different value than the one it started with.
 */
using System;

namespace Licensing
{
    /// <summary>
    /// Derives from StringConverter, so any input that matches no table entry falls through to the
    /// base string conversion.
    /// </summary>
    class LabelStringConverter : System.ComponentModel.StringConverter
    {
        /// <summary>
        /// Compares the text with string.Equals against each display entry in turn and returns the
        /// paired value of the first match. Input that is not a string, or that matches none of the
        /// fifteen entries, goes to the base converter.
        /// </summary>
        public override object ConvertFrom(System.ComponentModel.ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value)
        {
            if (value is string)
            {
                string s = value as string;
                // Each pair here must mirror one in ConvertTo; otherwise a value picked from the
                // list would not display as the same text it was chosen by.
                if (s.Equals(StringTable.ReadString(5280))) return StringTable.ReadString(2534);
                if (s.Equals(StringTable.ReadString(5325))) return StringTable.ReadString(2537);
                if (s.Equals(StringTable.ReadString(5368))) return StringTable.ReadString(2540);
                if (s.Equals(StringTable.ReadString(5447))) return StringTable.ReadString(2546);
                if (s.Equals(StringTable.ReadString(5524))) return StringTable.ReadString(2549);
                if (s.Equals(StringTable.ReadString(5609))) return StringTable.ReadString(2552);
                // Returns entry 2558, while ConvertTo also maps entry 2555 to this same text.
                if (s.Equals(StringTable.ReadString(5692))) return StringTable.ReadString(2558);
                if (s.Equals(StringTable.ReadString(5745))) return StringTable.ReadString(2561);
                if (s.Equals(StringTable.ReadString(5810))) return StringTable.ReadString(2641);
                if (s.Equals(StringTable.ReadString(5859))) return StringTable.ReadString(2644);
                if (s.Equals(StringTable.ReadString(5938))) return StringTable.ReadString(2647);
                if (s.Equals(StringTable.ReadString(5983))) return StringTable.ReadString(2650);
                if (s.Equals(StringTable.ReadString(6026))) return StringTable.ReadString(2653);
                if (s.Equals(StringTable.ReadString(6107))) return StringTable.ReadString(2656);
                if (s.Equals(StringTable.ReadString(6188))) return StringTable.ReadString(2662);
            
            }
            return base.ConvertFrom (context, culture, value);
        }

        /// <summary>
        /// Handles only a string destination. The value's own Equals is used, so a value of another
        /// type, such as a boxed number, matches nothing and reaches the base converter.
        /// </summary>
        public override object ConvertTo(System.ComponentModel.ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value, System.Type destinationType)
        {
            if (destinationType == typeof(string)) {
                if (value.Equals(StringTable.ReadString(2534))) return StringTable.ReadString(5280);
                if (value.Equals(StringTable.ReadString(2537))) return StringTable.ReadString(5325);
                if (value.Equals(StringTable.ReadString(2540))) return StringTable.ReadString(5368);
                if (value.Equals(StringTable.ReadString(2546))) return StringTable.ReadString(5447);
                if (value.Equals(StringTable.ReadString(2549))) return StringTable.ReadString(5524);
                if (value.Equals(StringTable.ReadString(2552))) return StringTable.ReadString(5609);
                if (value.Equals(StringTable.ReadString(2555)) || value.Equals(StringTable.ReadString(2558))) return StringTable.ReadString(5692);
                if (value.Equals(StringTable.ReadString(2561))) return StringTable.ReadString(5745);
                // Entry 2520, which CheckboxField.Text also returns, is accepted as a second value
                // for this display text.
                if (value.Equals(StringTable.ReadString(2520)) || value.Equals(StringTable.ReadString(2641))) return StringTable.ReadString(5810);
                if (value.Equals(StringTable.ReadString(2644))) return StringTable.ReadString(5859);
                if (value.Equals(StringTable.ReadString(2647))) return StringTable.ReadString(5938);
                if (value.Equals(StringTable.ReadString(2650))) return StringTable.ReadString(5983);
                if (value.Equals(StringTable.ReadString(2653))) return StringTable.ReadString(6026);
                if (value.Equals(StringTable.ReadString(2656))) return StringTable.ReadString(6107);
                if (value.Equals(StringTable.ReadString(2659)) || value.Equals(StringTable.ReadString(2662))) return StringTable.ReadString(6188);
            
            }
            return base.ConvertTo (context, culture, value, destinationType);
        }
    
        /// <summary>
        /// Returning true makes a designer ask GetStandardValues for a list of choices.
        /// </summary>
        public override bool GetStandardValuesSupported(System.ComponentModel.ITypeDescriptorContext context)
        {
			return true; 
        }

        public override System.ComponentModel.TypeConverter.StandardValuesCollection GetStandardValues(System.ComponentModel.ITypeDescriptorContext context)
        {
			// These fifteen entries are exactly the results ConvertFrom can produce, in the same
			// order. Entries 2520, 2555 and 2659 can be displayed but are never offered as
			// choices.
			return new System.ComponentModel.TypeConverter.StandardValuesCollection (new string[] { StringTable.ReadString(2534), StringTable.ReadString(2537), StringTable.ReadString(2540), StringTable.ReadString(2546), StringTable.ReadString(2549), StringTable.ReadString(2552), StringTable.ReadString(2558), StringTable.ReadString(2561), StringTable.ReadString(2641), StringTable.ReadString(2644), StringTable.ReadString(2647), StringTable.ReadString(2650), StringTable.ReadString(2653), StringTable.ReadString(2656), StringTable.ReadString(2662) });
        }
    
    }
}
