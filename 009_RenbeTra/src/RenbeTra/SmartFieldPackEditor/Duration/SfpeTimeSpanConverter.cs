namespace RenbeTra.SmartFieldPackEditor.Duration
{
	/// <summary>
	/// TimeSpan converter of the duration editor: an empty string is no duration (null), and null
	/// is shown as an empty string.
	/// </summary>
	public class SfpeTimeSpanConverter : System.ComponentModel.TimeSpanConverter
	{
		public override object ConvertFrom(System.ComponentModel.ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value)
		{
			if (value is string)
				if ((value as string).Trim().Length == 0)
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
