namespace RenbeTra.SmartFieldPackEditor.DateTimePack
{
	/// <summary>
	/// A numeric field of a date (year, month, day, hour...) that keeps the part of the custom
	/// format it shows.
	/// </summary>
	public class DateTimeField : NumericField
	{
		private string m_customFormat = "";

		public DateTimeField(string name, string customFormat, int maxChars, int minValue, int maxValue) : base(name, maxChars, minValue, maxValue)
		{
			m_customFormat = customFormat;
		}

		public DateTimeField(string name, string customFormat, int maxChars) : base(name, maxChars)
		{
			m_customFormat = customFormat;
		}

		public string CustomFormat
		{
			get { return m_customFormat; }
		}
	}
}
