/*
 * Month part of a date-time field pack, limited to 1 to 12. A format starting with '%' shows the
 * month without padding. In a fixed-width pack, such a format also right-aligns the month in a
 * width measured from a sample resource string. Other formats pad to two digits, so 3 shows as 03.
 */
using System.Drawing;

using RenbeTra.SmartFieldPackEditor;


namespace RenbeTra.SmartFieldPackEditor.DateTimePack
{
	public class MonthField : DateTimeField
	{
		public static readonly string FieldName=Resource.GetString("MonthField_FieldName");

		public MonthField(string customFormat):
			base(FieldName,customFormat,2,1,12)
		{
		}

		// Specific methods:
		public override Size GetSize (Graphics graphics)
		{
			if ((OwnerFieldPack.FixedWidth) && (CustomFormat[0]=='%'))
			{
				// Measured on the first call and cached, so later calls skip the text measurement.
				if (MaxSize==Size.Empty)
				{
					MaxSize=this.GetSize(graphics,Resource.GetString("DateTime_DefaultMonthText"));
				}
				return MaxSize;
			}
			return base.GetSize(graphics);
		}

		public override RenbeTra.SmartFieldPackEditor.Field.TextAlignments TextAlignment
		{
			get
			{
				if ((OwnerFieldPack.FixedWidth) && (CustomFormat[0]=='%'))
				{
					return Field.TextAlignments.Right;
				}
				return base.TextAlignment;
			}
		}

		public override string GetText(object value)
		{
			if ((CustomFormat[0]=='%') || ((int)value >= 10))
			{
				return value.ToString();
			}
			else
			{
				return string.Format("0{0}",(int)value);
			}				
		}

		public override string Text
		{
 			get
 			{
				if (this.EditionInProgress)
				{
					return base.Text;
				}
				else
				{
					return this.GetText(this.Value);
				}
			}
		}
	}
}
