/*
 * A numeric field that also carries a format string, set once at construction and exposed
 * read-only; the constructors pass the name, width and optional bounds on to NumericField.
 */
using System.Windows.Forms;

namespace RenbeTra.SmartFieldPackEditor.Duration
{
	public class TimeSpanField : NumericField
	{
		public TimeSpanField(string name, string customFormat, int maxChars, int minValue, int maxValue) : base(name, maxChars, minValue, maxValue)
		{
			m_customFormat = customFormat;
		}

		public TimeSpanField(string name, string customFormat, int maxChars) : base(name, maxChars)
		{
			m_customFormat = customFormat;
		}

		public string CustomFormat
		{
			get { return m_customFormat; }
		}

		private string m_customFormat = "";
	}
}
