/*
 * Converts between text and 32-bit unsigned values through the standard UInt32Converter, with one
 * extra case each way: empty text becomes null and a null value becomes empty text, so an unset
 * value survives a round trip.
 */
using System;
using System.ComponentModel;
using System.Globalization;
using System.Resources;

namespace RenbeTra.SmartFieldPackEditor.IpAddress
{
    public class IpAddressValueConverter : UInt32Converter
    {
        public IpAddressValueConverter()
            : base()
        {
        }
        public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture,
                object value)
        {
            // Empty text is read as no value and returned as null instead of being parsed.
            if (value is string && (value as string).Length == 0)
            {
                return null;
            }
            return base.ConvertFrom(context, culture, value);
        }
        public override object ConvertTo(ITypeDescriptorContext context,
                 CultureInfo culture, object value, Type destinationType)
        {
            if (value == null)
            {
                return "";
            }
            return base.ConvertTo(context, culture, value, destinationType);
        }
    }

}
