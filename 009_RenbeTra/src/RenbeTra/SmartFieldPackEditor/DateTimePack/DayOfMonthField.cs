namespace RenbeTra.SmartFieldPackEditor.DateTimePack
{
	#region Imports
	using System;
	using System.Drawing;
	using System.Windows.Forms;
	#endregion

	#region DayOfMonthField class
	/// <summary>
	/// Displays and allows to modify the day of the month of a date; the maximum
	/// value of DateTimeField.MaxValue is automatically adjusted based
  /// on the number of days in the month in the managed date corresponding to
  /// OwnerFieldPack.Value.
	/// </summary>
	public class DayOfMonthField : DateTimeField
	{
		#region Fields
		static public readonly string FieldName = Licensing.StringTable.ReadString(4972);
		#endregion

		#region Constructor
    /// <summary>
    /// Two characters wide; MinValue and MaxValue are set when the owner pack is assigned.
    /// </summary>
    public DayOfMonthField(string customFormat) : base(FieldName, customFormat, 2)
		{}
		#endregion

		#region Functions
		/// <summary>
		/// Limits the day to the month of the owner's date, for example 29 for February 2024 and 30
		/// for April. MaxValue stays unchanged while the owner value is null.
		/// </summary>
		private void AdjustMaximumValue()
		{
			MinValue = 1;
			if (OwnerFieldPack != null)
			{
				if (OwnerFieldPack.Value != null)
				{
          DateTime d = (DateTime)OwnerFieldPack.Value;
					MaxValue = DateTime.DaysInMonth(d.Year, d.Month);
				}
			}
		}
		#endregion

		#region Overrides
		public override FieldPack OwnerFieldPack
		{
			get{return base.OwnerFieldPack;}
			set
			{
				base.OwnerFieldPack = value;
				// The limit is set right away and then tracked through ValueChanged. Assigning the
				// owner again adds the handler a second time, and a null owner throws here.
				AdjustMaximumValue();
        OwnerFieldPack.ValueChanged += OnOwnerFieldPackValueChanged;
			}
		}

    void OnOwnerFieldPackValueChanged(object sender, EventArgs e)
    {
      AdjustMaximumValue();
    }

    public override System.Drawing.Size GetSize(Graphics graphics)
    {
      if (OwnerFieldPack.FixedWidth == false || CustomFormat[0] != '%')
        return base.GetSize(graphics);
      
      // The padded size is measured once and reused from MaxSize.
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

		/// <summary>
		/// Returns the text to show for particular field value.
		/// May be overriden in classes derived from Field
		/// </summary>
		/// <param name="value">A field value for which we want the representation</param>
		/// <returns>The text representation of the value</returns>
		public override string GetText(object value)
		{
      // value must be a boxed int, otherwise the cast throws.
      if (CustomFormat[0] == '%' || (int)value >= 10)
        return value.ToString();
      return string.Format(Licensing.StringTable.ReadString(3958), value);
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
