namespace RenbeTra.SmartFieldPackEditor.DateTimePack
{
	public partial class DateTimeFieldPack
	{
		/// <summary>Custom format of the abbreviated month name.</summary>
		public const string CustomValueMMM = "MMM";
	}
}
