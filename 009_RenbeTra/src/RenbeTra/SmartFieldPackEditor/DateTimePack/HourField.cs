/*
 * Shows the hour of the owner's date as a DateTimeField of two characters, limited to 0–23.
 */
namespace RenbeTra.SmartFieldPackEditor.DateTimePack
{
	#region Imports
	using System.Drawing;
	using System.Windows.Forms;
	#endregion

	#region HourField class
	/// <summary>
	/// Displays the hour.
	/// </summary>
	public class HourField : DateTimeField
	{
		#region Fields
    static public readonly string FieldName = Licensing.StringTable.ReadString(4963);
		#endregion

		#region Constructor
		public HourField(string customFormat) : base(FieldName, customFormat, 2, 0, 23)
		{}
		#endregion

    #region Field functions

    public override System.Drawing.Size GetSize(Graphics graphics)
    {
      // The fixed-width size is measured once from a string-table sample and then cached in
      // MaxSize.
      if (OwnerFieldPack.FixedWidth == false || CustomFormat[0] != '%')
        return base.GetSize(graphics);

      if (MaxSize == Size.Empty && CustomFormat[0] == '%')
        MaxSize = GetSize(graphics, Licensing.StringTable.ReadString(3953));
      return MaxSize;
    }

    public override TextAlignments TextAlignment
    {
      get
      {
        if (OwnerFieldPack.FixedWidth && CustomFormat[0] == '%')
          return TextAlignments.Right;
        return base.TextAlignment;
      }
    }
    #endregion

    #region Text functions
    public override string GetText(object value)
		{
			int d = (int) value;
      // For three string-table formats the hour is converted to the 12-hour clock: 0 becomes 12,
      // 13 becomes 1, and 12 stays 12.
      if (CustomFormat == Licensing.StringTable.ReadString(3077) || CustomFormat == Licensing.StringTable.ReadString(3069) || CustomFormat == Licensing.StringTable.ReadString(4958))
			{
				if (d == 0)
					d = 12;
				else if (d > 12)
					d -= 12;
			}

      // A leading '%' or a two-digit hour is shown as a bare number. Otherwise the hour goes
      // through a string-table format, so 9 does not print directly.
      if (CustomFormat[0] == '%' || d >= 10)
        return d.ToString();
      return string.Format(Licensing.StringTable.ReadString(3958), d);
    }

    public override string Text
		{
			get
			{
				// While a field edit is in progress, the typed text is shown instead of the
				// formatted value.
				if (EditionInProgress)
					return base.Text;
				return GetText(Value);
			}
		}
		#endregion
	}
  #endregion
}
