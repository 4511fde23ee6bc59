using System;
using System.Drawing;

namespace RenbeTra.SmartFieldPackEditor.Duration
{
	/// <summary>
	/// Hours of a duration. "h"/"hh" show the hours padded to MaxChars digits, "H"/"HH" show them
	/// as they are. When hours lead the pack, the field shows the total hours.
	/// </summary>
	public class TimeSpanHourField : TimeSpanField
	{
		public static readonly string FieldName = "Hour";

		public TimeSpanHourField(string customFormat) : base(FieldName, customFormat, 2, 0, 23)
		{
		}
		public override TextAlignments TextAlignment
		{
			get
			{
				return TextAlignments.Right;
			}
		}
		public override Size GetSize(Graphics graphics)
		{
			if (!OwnerFieldPack.FixedWidth || CustomFormat[0] == 'H')
			{
				return base.GetSize(graphics);
			}
			if (this.MaxSize == Size.Empty)
			{
				this.MaxSize = GetSize(graphics, new string('0', MaxChars));
			}
			return this.MaxSize;
		}
		public override string GetText(object value)
		{
			if (this.CustomFormat[0] == 'H')
			{
				return value.ToString();
			}
			string format = "{0:" + new string('0', this.MaxChars) + "}";
			return string.Format(format, (int) value);
		}
		public override string Text
		{
			get
			{
				if (this.EditionInProgress)
				{
					return base.Text;
				}
				return this.GetText(this.Value);
			}
		}
		public override void Increment()
		{
			TimeSpanFieldPack durationFieldPack = (TimeSpanFieldPack) this.OwnerFieldPack;
			if (durationFieldPack.ChangeValueAtFieldBounds && ((int) this.Value) == this.MaxValue && !durationFieldPack.HourIsMostSignificantField)
			{
				this.OwnerFieldPack.Value = ((TimeSpan) this.OwnerFieldPack.Value).Add(new TimeSpan(1, 0, 0));
			}
			else
			{
				base.Increment();
			}
		}
		public override void Decrement()
		{
			TimeSpanFieldPack durationFieldPack = (TimeSpanFieldPack) this.OwnerFieldPack;
			if (durationFieldPack.ChangeValueAtFieldBounds && ((int) this.Value) == this.MinValue && (TimeSpan) this.OwnerFieldPack.Value > new TimeSpan(1, 0, 0))
			{
				this.OwnerFieldPack.Value = ((TimeSpan) this.OwnerFieldPack.Value).Add(new TimeSpan(-1, 0, 0));
			}
			else
			{
				base.Decrement();
			}
		}
	}
}
