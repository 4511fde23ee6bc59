using RenbeTra.SmartFieldPackEditor;

namespace Licensing
{
	/// <summary>
	/// One of the four numbers (0 to 255) of an IP address; the n-th segment is named
	/// FieldNamePrefix + n.
	/// </summary>
	internal class IpSegmentField : NumericField
	{
		public static readonly string FieldNamePrefix = "IpSegment";

		public IpSegmentField(int number) : base(FieldNamePrefix + number, 3, 0, 255)
		{
		}
	}
}
