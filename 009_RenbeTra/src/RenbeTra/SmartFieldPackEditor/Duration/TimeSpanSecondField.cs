/*
 * Seconds field of a duration editor, limited to 0..59 in two characters. The first character of
 * its format string picks the display: 'S' shows the plain number, and anything else pads the
 * value with zeros to MaxChars. At the field's bounds, Increment and Decrement can move the owning
 * pack's whole TimeSpan by one second instead of wrapping.
 */
using System;
using System.Windows.Forms;
using System.Drawing;

namespace RenbeTra.SmartFieldPackEditor.Duration
{
	public class TimeSpanSecondField : TimeSpanField
	{
		public TimeSpanSecondField(string customFormat) : base(TimeSpanSecondField.FieldName, customFormat, 2, 0, 59)
		{
		}

		public static readonly string FieldName = "60_SEC";

        public override TextAlignments TextAlignment
		{
			get { return TextAlignments.Right; }
		}

		public override Size GetSize(Graphics graphics)
		{
			// In fixed-width mode with a format starting with 's', the width of MaxChars zeros is
			// measured once and cached in MaxSize.
			if (!OwnerFieldPack.FixedWidth || CustomFormat[0] == 'S')
			{
				return base.GetSize(graphics);
			}

			if (MaxSize == Size.Empty)
			{
				if (CustomFormat[0] == 's')
				{

					MaxSize = GetSize(graphics, new String('0', MaxChars));

				}

			}

			return MaxSize;
		}
		public override string GetText(object value)
		{
			if (CustomFormat[0] == 'S')
			{
				return value.ToString();
			}

			// With MaxChars 2 the format becomes "{0:00}", so a value of 7 displays as "07".
			string format = new String('0', MaxChars);
			format = "{0:" + format + "}";

			return String.Format(format, (int)value);
		}

		public override string Text
		{
			get
			{
				if (EditionInProgress)
					return base.Text;
				else
					return GetText(Value);
			}
		}

		public override void Increment()
		{
			if (((TimeSpanFieldPack)OwnerFieldPack).ChangeValueAtFieldBounds)
			{
				if (! ((TimeSpanFieldPack)OwnerFieldPack).SecondIsMostSignificantField)
				{
					// At 59 this adds one second to the pack's TimeSpan, so the carry goes into
					// the minutes instead of wrapping the seconds to 0.
					if ((int)Value == MaxValue)
					{
						OwnerFieldPack.Value = ((TimeSpan)OwnerFieldPack.Value).Add(new TimeSpan(0, 0, 1));
						return;
					}
				}
			}

			base.Increment();
		}

		public override void Decrement()
		{
			if (((TimeSpanFieldPack)OwnerFieldPack).ChangeValueAtFieldBounds)
			{
				if ((int)Value == MinValue)
				{
					// It only borrows when the total is more than one second; otherwise the field
					// wraps through the base class.
					if ((TimeSpan)OwnerFieldPack.Value > new TimeSpan(0, 0, 1))
					{
						OwnerFieldPack.Value = ((TimeSpan)OwnerFieldPack.Value).Add(new TimeSpan(0, 0, -1));
						return;
					}
				}
			}

			base.Decrement();
		}
	}
}
