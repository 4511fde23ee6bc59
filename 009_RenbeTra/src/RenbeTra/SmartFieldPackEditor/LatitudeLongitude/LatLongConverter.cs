/*
 * A decimal converter that turns an empty string into null on input and null into an empty string
 * on output, so a cleared value survives a round trip.
 */
using System;

namespace RenbeTra.SmartFieldPackEditor.LatitudeLongitude
{
	public class LatLongConverter : System.ComponentModel.DecimalConverter
	{
		public LatLongConverter() : base()
		{
		}

		public override object ConvertFrom(System.ComponentModel.ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value)
		{
			// Only a zero-length string becomes null; whitespace still goes to decimal parsing.
			if (value is string)
				if ((value as string).Length == 0)
					return null;

			return base.ConvertFrom(context, culture, value);
		}

		public override object ConvertTo(System.ComponentModel.ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value, System.Type destinationType)
		{
			if (value == null)
				return "";

			return base.ConvertTo(context, culture, value, destinationType);
		}
	}
}
