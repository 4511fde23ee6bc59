using System;
using System.Drawing;

namespace RenbeTra.SmartFieldPackEditor.Duration
{
	/// <summary>
	/// Defines a FieldPackField for a FieldPack representing a TimeSpan.
	/// </summary>
	public class TimeSpanMinuteField : TimeSpanField
	{
		/// <summary>
		/// Default name of the minute field in a TimeSpanFieldPack.
		/// </summary>
		public static readonly string FieldName = "Minute";

		/// <summary>
		/// Initializes a new instance of the TimeSpanMinuteField class.
		/// </summary>
		public TimeSpanMinuteField(string customFormat) : base(FieldName, customFormat, 2, 0, 59)
		{
		}
		/// <summary>
		/// Gets the text alignment of this field.
		/// </summary>
		public override TextAlignments TextAlignment
		{
			get
			{
				return TextAlignments.Right;
			}
		}
		/// <summary>
		/// Gets the size of this field's text.
		/// </summary>
		/// <param name="graphics">Graphics object for a drawing</param>
		/// <returns>Size of this field's text</returns>
		public override Size GetSize(Graphics graphics)
		{
			if (!OwnerFieldPack.FixedWidth || CustomFormat[0] == 'M')
			{
				return base.GetSize(graphics);
			}
			if (this.MaxSize == Size.Empty && this.CustomFormat[0] == 'm')
			{
				this.MaxSize = GetSize(graphics, new string('0', MaxChars));
			}
			return this.MaxSize;
		}
		/// <summary>
		/// Gets the text which represent this field.
		/// </summary>
		/// <param name="value">Value to get a text from</param>
		/// <returns>String that represent this field according to its value</returns>
		public override string GetText(object value)
		{
			if (this.CustomFormat[0] == 'M')
			{
				return value.ToString();
			}
			string format = new string('0', this.MaxChars);
			format = "{0:" + format + "}";
			return string.Format(format, (int) value);
		}
		/// <summary>
		/// Gets the text which represent this field.
		/// </summary>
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
		/// <summary>
		/// Increments the value of this field.
		/// </summary>
		public override void Increment()
		{
			TimeSpanFieldPack durationFieldPack = (TimeSpanFieldPack) this.OwnerFieldPack;
			// At 59 with bound rollover on, the whole duration gains one minute so the carry
			// reaches the hours, unless minutes are the most significant field.
			if (durationFieldPack.ChangeValueAtFieldBounds && ((int) this.Value) == this.MaxValue)
			{
				if (durationFieldPack.MinuteIsMostSignificantField )
				{
					base.Increment();
				}
				else
				{
					this.OwnerFieldPack.Value = ((TimeSpan) this.OwnerFieldPack.Value).Add(new TimeSpan(0, 1, 0));
				}
			}
			else
			{
				base.Increment();
			}
		}
		/// <summary>
		/// Decrements the value of this field.
		/// </summary>
		public override void Decrement()
		{
			TimeSpanFieldPack durationFieldPack = (TimeSpanFieldPack) this.OwnerFieldPack;
			// At 0 with bound rollover on, one minute is taken from the whole duration, but only
			// while it exceeds one minute, so it never goes below zero.
			if (durationFieldPack.ChangeValueAtFieldBounds && ((int) this.Value) == this.MinValue && (TimeSpan) this.OwnerFieldPack.Value > new TimeSpan(0, 1, 0))
			{
				this.OwnerFieldPack.Value = ((TimeSpan) this.OwnerFieldPack.Value).Add(new TimeSpan(0, -1, 0));
			}
			else
			{
				base.Decrement();
			}
		}
	}
}
