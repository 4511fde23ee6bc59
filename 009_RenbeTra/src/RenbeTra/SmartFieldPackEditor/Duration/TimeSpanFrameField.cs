using System;
using System.Drawing;
using System.Windows.Forms;

namespace RenbeTra.SmartFieldPackEditor.Duration
{
	/// <summary>
	/// Represents a time span frame field
	/// </summary>
	public class TimeSpanFrameField : TimeSpanField
	{
		#region Members
        public static readonly string FieldName = "FRAME";

        double dFramesPerSecond;
		#endregion

		#region Constructors

        /// <summary>
        /// Creates a new SmartEditor TimeSpanFrame field assigned to the SmartFieldPack TimeSpanFrameField field pack
        /// </summary>
        /// <param name="customFormat">The desired field format</param>
        /// <param name="framesPerSecond">Frames per second to use in the decimal NTSC duration/frame correspondance</param>
        public TimeSpanFrameField(string customFormat, double framesPerSecond)
            : base(FieldName, customFormat, ((int)framesPerSecond).ToString().Length,
                   // Range is 0 -> framesPerSecond - 1
                   0, (int)Math.Round(framesPerSecond) - 1)
        {
            dFramesPerSecond = framesPerSecond;
        }
		#endregion

		#region Public properties
        /// <summary>
        /// Gets the framesPerSecond arg
        /// </summary>
        public double FramesPerSecond { get { return dFramesPerSecond; } }
        /// <summary>
        /// Gets the horizontal text alignment
        /// </summary>
        public override Field.TextAlignments TextAlignment
        {
            get { return Field.TextAlignments.Left; }
        }
        #endregion
        
        #region Public methods
        /// <summary>
        /// Gets the pixel size that will be taken by the field when it will be drawn
        /// </summary>
        /// <param name="graphics">Graphics object that can be used to compute the size</param>
        /// <returns>Pixel size of the field</returns>
        public override Size GetSize(Graphics graphics)
        {
            // A width is cached only for 'v' with a fixed-width pack; 'V' and packs without a
            // fixed width are measured from the current text each time.
            if ((!OwnerFieldPack.FixedWidth) || (CustomFormat[0] == 'V'))
                return base.GetSize(graphics);
            if ((MaxSize == Size.Empty) && (CustomFormat[0] == 'v'))
                MaxSize = GetSize(graphics, new string('0', MaxChars));
            return MaxSize;
        }
        /// <summary>
        /// Gets the text displayed for a value
        /// </summary>
        /// <param name="value">Value for which text representation is desired</param>
        /// <returns>Text representation of a value (can differ of the user value in case of a SmartPack picture field)</returns>
        public override string GetText(object value)
        {
            // V = value = shows only the Value part (without Days, Hours, ...)
            if (CustomFormat[0] == 'V') return value.ToString();
            // For other formats (v)
            string str = new string('0', MaxChars);
            str = "{0:" + str + "}";
            // The frame number is zero-padded to the full width, e.g. 7 with 2 digits shows as
            // "07".
            return string.Format(str, (int)value);
        }
        /// <summary>
        /// Returns the text representation of the field
        /// </summary>
        /// <value>String which represents a text</value>
        public override string Text
        {
            get
            {
                if (EditionInProgress) return base.Text;
                return GetText(Value);
            }
        }
        /// <summary>
        /// Increments the field like when the user want to increment field (ie : by pressing the + key or the Up cursor key)
        /// </summary>
        /// <remarks>Also the field should compute the value and call OwnerField.ComputeAndSetValueFromField if precision == max</remarks>
        public override void Increment()
        {
            if (((TimeSpanFieldPack)OwnerFieldPack).ChangeValueAtFieldBounds)
            {
                if ((int)Value == MaxValue)
                {
                    TimeSpan ts = (TimeSpan)OwnerFieldPack.Value;
                    // Rebuilding from whole seconds drops the frame part, so stepping past the
                    // last frame lands on frame zero of the next second.
                    ts = new TimeSpan(ts.Days, ts.Hours, ts.Minutes, ts.Seconds + 1);
                    OwnerFieldPack.Value = ts;
                    return;
                }
            }
            base.Increment();
        }
        /// <summary>
        /// Decrements the field like when the user want to decrement field (ie : by pressing the - key or the Down cursor key)
        /// </summary>
        /// <remarks>Also the field should compute the value and call OwnerField.ComputeAndSetValueFromField if precision == max</remarks>
        public override void Decrement()
        {
            if (((TimeSpanFieldPack)OwnerFieldPack).ChangeValueAtFieldBounds)
            {
                if ((int)Value == MinValue)
                {
                    // One frame lasts 10^7 / FramesPerSecond ticks, e.g. 25 fps gives 400000 ticks
                    // (40 ms). The carry only happens when the span is longer than one frame, so
                    // it never goes below zero.
                    if ((TimeSpan)OwnerFieldPack.Value > new TimeSpan((long)(1.0/FramesPerSecond*TimeSpan.TicksPerSecond)))
                    {
                        TimeSpan ts = (TimeSpan)OwnerFieldPack.Value;
                        // Subtracting one frame from the whole second lands on the last frame of
                        // the previous second.
                        ts = new TimeSpan(ts.Days, ts.Hours, ts.Minutes, ts.Seconds) - new TimeSpan((long)(1.0/FramesPerSecond*TimeSpan.TicksPerSecond));
                        OwnerFieldPack.Value = ts;
                        return;
                    }
                }
            }
            base.Decrement();
        }
        #endregion


    }
}
