using System;
using System.ComponentModel;
using System.Globalization;
using System.Windows.Forms;

namespace RenbeTra.SmartFieldPackEditor.DateTimePack
{
	public class DateTimeConverter : System.ComponentModel.DateTimeConverter
	{
		public DateTimeConverter()
		{
		}

		public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType) 
		{	
			if (destinationType == typeof(string))
			{
				if (value is DateTime)
				{	
					DateTime dt = (DateTime) value;	
					if( culture == null )
						culture = CultureInfo.CurrentCulture;
					DateTimeFormatInfo info = null;
					info = (DateTimeFormatInfo) culture.GetFormat(typeof(DateTimeFormatInfo));
					// The invariant culture uses the sortable "s" pattern for midnight values so
					// they round-trip; other values use its general format.
					if( culture == CultureInfo.InvariantCulture )
					{
						if (dt.TimeOfDay.TotalSeconds == 0) 
						{	
							return dt.ToString("s", culture);
						} 
						else 
						{
							return dt.ToString(culture);
						}
					}
					else if (dt.TimeOfDay.TotalSeconds == 0)
					{
						// The pattern comes from the given culture but is rendered with the
						// current culture's names and separators.
						return dt.ToString(info.ShortDatePattern, CultureInfo.CurrentCulture);
					}
					else
					{
						return dt.ToString(info.ShortDatePattern + " " + info.ShortTimePattern, CultureInfo.CurrentCulture);
					}
				}
			}

			return base.ConvertTo(context, culture, value, destinationType);
		}
	}
						
	/// <summary>
	/// Type converter for the Value property of the DateTimePicker control.
	/// In the ConvertTo method, the date is formatted with the format defined by the Format and CustomFormat properties of the control.
	/// In the ConvertFrom method, the string is parsed with DateTime.ParseExact using the format defined by the Format and CustomFormat properties.
	/// </summary>
	public class DateTimeValueConverter : DateTimeConverter
	{
		public DateTimeValueConverter()
		{
		}

		/// <summary>
		/// Overridden from DateTimeConverter
		/// </summary>
		/// <param name="context"></param>
		/// <param name="culture"></param>
		/// <param name="value"></param>
		/// <param name="destinationType"></param>
		/// <returns></returns>
		public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType) 
		{	
			if (destinationType == typeof(string))
			{
				if (value is DateTime)
				{	
					DateTime dt = (DateTime) value;						
						
					// Only a DateTimePicker instance supplies the format; without one the result
					// is an empty string. A null context throws here.
					if ((context.Instance is DateTimePicker))
					{
						DateTimePicker dtp = (DateTimePicker) context.Instance;
						CultureInfo ci = dtp.CultureInfo;
						string str;
						try
						{
							if (dtp.Format == DateTimePickerFormat.Long)
								str = dt.ToString("D", ci);
							else if (dtp.Format == DateTimePickerFormat.Short)
								str = dt.ToString("d", ci);
							else if (dtp.Format == DateTimePickerFormat.Time)
								str = dt.ToString("t", ci);
							else
							{
								// The custom format also goes through DateTime.ToString, so the
								// frame token comes out as whatever that method makes of it and is
								// swapped below.
								str = dt.ToString(dtp.CustomFormat, ci);

								// Insert the frame value
								FieldPack owner = dtp.GetFieldPack(DateTimeFieldPack.FieldPackName);
								Field field = owner.GetField(FrameField.FieldName);
								// EmptyField is the marker for a pack without a frame field.
								if (field != owner.EmptyField)
								{
									FrameField f = field as FrameField;

									// Effective time in 100 nanosec
									long time = dt.Ticks % TimeSpan.TicksPerDay;
									// Rest in 100 nanosec
									int ticksInSecond = (int)(time % TimeSpan.TicksPerSecond);
									
									// calculation of the frame
									int frameNumber = Math.Min((int)Math.Round(ticksInSecond * f.FramesPerSecond / TimeSpan.TicksPerSecond), f.MaxValue);
									
									// Frame number = sub-second ticks × fps / ticks per second,
									// rounded. At 25 fps, 0.5 s (5,000,000 ticks) gives frame 12
									// (12.5 rounds to even); 0.52 s gives 13.
									str = str.Replace(f.CustomFormat, f.GetText(frameNumber));
								}
							}
						}
						catch (FormatException)
						{
							// A custom format that .NET rejects falls back to the default
							// culture's general format.
							str = dt.ToString();
						}

						return str;
					}
					
					return "";
				}
			}

			return base.ConvertTo(context, culture, value, destinationType);
		}

		public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
		{	
			if (value is string && context.Instance is DateTimePicker)
			{
				DateTimePicker dtp = (DateTimePicker) context.Instance;
				CultureInfo ci = dtp.CultureInfo;
				string str;

				if (dtp.Format == DateTimePickerFormat.Long)
					str = "D";
				else if (dtp.Format == DateTimePickerFormat.Short)
					str = "d";
				else if (dtp.Format == DateTimePickerFormat.Time)
					str = "t";
				else
					str = ((DateTimePicker)context.Instance).CustomFormat;

				string text = ((string)value).Trim();
				// Empty text or the picker's null string map to DateTime.MinValue, the value used
				// for no date.
				if ((text.Length == 0) || (text.Equals(dtp.NullString)))
					return DateTime.MinValue;

				try
				{
					// Parsing is exact, so text must match the picker format; on failure the base
					// converter tries a general parse.
					return DateTime.ParseExact(text, str, ci);
				}
				catch (FormatException)
				{}
			}

			return base.ConvertFrom(context, culture, value);
		}
	}
}
