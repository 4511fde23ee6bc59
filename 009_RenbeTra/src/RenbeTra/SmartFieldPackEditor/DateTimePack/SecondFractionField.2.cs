namespace RenbeTra.SmartFieldPackEditor.DateTimePack
{
	public partial class SecondFractionField
	{
		/// <summary>
		/// The format is "f".."fffffff" or "F".."FFFFFFF" (a single letter comes as "%f"); its
		/// length gives the number of digits.
		/// </summary>
		public SecondFractionField(string customFormat)
			: base(FieldName, customFormat.TrimStart('%'), customFormat.TrimStart('%').Length, 0, (int)System.Math.Pow(10, customFormat.TrimStart('%').Length) - 1)
		{
		}
	}
}
