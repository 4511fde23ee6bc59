/*
 * Shows the whole days of a TimeSpan, right-aligned, from 0 to 999, with a width equal to the
 * length of the custom format.
 */
namespace RenbeTra.SmartFieldPackEditor.Duration
{
  #region Imports
  using System;
	using System.Drawing;
	using System.Windows.Forms;
	#endregion

  #region TimeSpanDayField class
  /// <summary>
  /// Displays the number of days in a TimeSpan.
  /// </summary>
  public class TimeSpanDayField : TimeSpanField
	{
    #region Fields
    static public readonly string FieldName = Licensing.StringTable.ReadString(4993);
    #endregion

    #region Constructor
    public TimeSpanDayField(string customFormat) : base(FieldName, customFormat, customFormat.Length, 0, 999)
		{}
		#endregion

    #region Field overrides

    public override TextAlignments TextAlignment
    {
      get { return TextAlignments.Right; }
    }

    public override System.Drawing.Size GetSize(Graphics graphics)
    {
      // Lowercase 'd' uses the natural size. With uppercase 'D' and fixed width, the size of
      // MaxChars zeros is measured once and cached.
      if (OwnerFieldPack.FixedWidth == false || CustomFormat[0] == 'd')
        return base.GetSize(graphics);

      if (MaxSize == Size.Empty && CustomFormat[0] == 'D')
        MaxSize = GetSize(graphics, new string('0', MaxChars));
      return MaxSize;
    }

    public override string GetText(object value)
    {
      if (CustomFormat[0] == 'd')
        return value.ToString();

      // Uppercase formats pad with zeros: for "DDD", MaxChars is 3, so three zeros sit between two
      // string-table pieces that form the composite format.
      string format = new string('0', MaxChars);
      format = Licensing.StringTable.ReadString(1) + format + Licensing.StringTable.ReadString(8);
      return string.Format(format, (int) value);
    }

    public override string Text
    {
      get
      {
        if (EditionInProgress)
          return base.Text;
        return GetText(Value);
      }
    }
    #endregion
  }
  #endregion
}
