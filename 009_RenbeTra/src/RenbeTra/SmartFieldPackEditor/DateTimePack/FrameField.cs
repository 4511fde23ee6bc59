using System;
using System.Drawing;

namespace RenbeTra.SmartFieldPackEditor.DateTimePack
{
	/// <summary>
	/// Defines a DateTimeField for date and time having FramesPerSecond.
	/// </summary>
	public class FrameField : DateTimeField
	{
		/// <summary>
		/// Default name of the section in a Date&amp;Time FieldPack.
		/// </summary>
		public static readonly string FieldName = "Frame";
		private double framesPerSecond;

		/// <summary>
		/// Initializes a new instance of the FrameField class.
		/// </summary>
		/// <param name="customFormat">Format of this field</param>
		/// <param name="framesPerSecond">Number of frames per second</param>
		public FrameField(string customFormat, double framesPerSecond) 
			: base(FieldName, customFormat, ((int) framesPerSecond).ToString().Length, 0, (int) Math.Round(framesPerSecond) - 1)
		{
			this.framesPerSecond = framesPerSecond;
		}
		/// <summary>
		/// Gets the number of frames per second.
		/// </summary>
		public double FramesPerSecond
		{
			get
			{
				return this.framesPerSecond;
			}
		}
		/// <summary>
		/// Gets the alignment of this field's text.
		/// </summary>
		public override TextAlignments TextAlignment
		{
			get
			{
				return TextAlignments.Left;
			}
		}
		/// <summary>
		/// Gets the size of this field's text.
		/// </summary>
		/// <param name="graphics">Graphics object used for a text</param>
		/// <returns>Size of this field's text</returns>
		public override Size GetSize(Graphics graphics)
		{
			// A leading 'V' means no padding, so its width varies with the value, like a
			// non-fixed-width pack.
			if (!OwnerFieldPack.FixedWidth || this.CustomFormat[0] == 'V')
			{
				return base.GetSize(graphics);
			}
			if (this.MaxSize == Size.Empty && this.CustomFormat[0] == 'v')
			{
				// The widest text is measured once as MaxChars zeros and cached; MaxSize stays
				// empty until the first call for a 'v' format.
				this.MaxSize = this.GetSize(graphics, new string('0', this.MaxChars));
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
			if (this.CustomFormat[0] == 'V')
			{
				return value.ToString();
			}
			// Zero-padding to MaxChars digits, so at 25 fps frame 3 shows as "03".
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
	}
}
