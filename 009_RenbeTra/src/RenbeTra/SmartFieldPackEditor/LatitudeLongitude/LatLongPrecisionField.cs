namespace RenbeTra.SmartFieldPackEditor.LatitudeLongitude
{
	/// <summary>
	/// The decimals of the last visible field (degrees, minutes or seconds), Precision digits.
	/// </summary>
	public class LatLongPrecisionField : NumericField
	{
		public static readonly string FieldName = "Precision";

		public LatLongPrecisionField(int precision)
			: base(FieldName, precision, 0, (int)System.Math.Pow(10, precision) - 1)
		{
		}

		public override string Text
		{
			get
			{
				if (this.EditionInProgress)
					return base.Text;
				return string.Format("{0:" + new string('0', MaxChars) + "}", this.Value);
			}
		}
	}
}
