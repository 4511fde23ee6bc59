/*
 * Seconds part of a date-time field pack, limited to 0 to 59 and shown like the month field. A
 * format starting with '%' is unpadded and, in a fixed-width pack, right-aligned. Other formats
 * pad to two digits, so 7 shows as 07.
 */
using System.Drawing;

using RenbeTra.SmartFieldPackEditor;


namespace RenbeTra.SmartFieldPackEditor.DateTimePack
{
	public class SecondField : DateTimeField
	{
		public static readonly string FieldName=Resource.GetString("SecondField_FieldName");

		public SecondField(string customFormat):
            base(FieldName,customFormat,2,0,59)
		{
		}

		// Specific methods:
        public override Size GetSize (Graphics graphics)
		{
			if ((OwnerFieldPack.FixedWidth) && (CustomFormat[0]=='%'))
			{
				if (MaxSize==Size.Empty)
				{
					if (CustomFormat[0]=='%')
					{
						// Sized from the same sample resource string the month field uses; the
						// result is cached in MaxSize after the first call.
						MaxSize=this.GetSize(graphics,Resource.GetString("DateTime_DefaultMonthText"));
					}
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
				if (EditionInProgress)
				{
					return base.Text;
				}
				return this.GetText(Value);
			}
		}

	}
}
