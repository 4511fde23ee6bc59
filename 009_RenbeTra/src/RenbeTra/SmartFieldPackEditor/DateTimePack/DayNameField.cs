using System;

namespace RenbeTra.SmartFieldPackEditor.DateTimePack
{
	/// <summary>
	/// Shows the name of the day of the week ("ddd" or "dddd") of the pack's date. It follows the
	/// date and is not typed into.
	/// </summary>
	public class DayNameField : DateTimeField
	{
		public static readonly string FieldName = "DayName";

		public DayNameField(string customFormat) : base(FieldName, customFormat, 2, 1, 31)
		{
			Selectable = false;
			Typeable = false;
		}

		public override string GetText(object value)
		{
			if (!(OwnerFieldPack.Value is DateTime))
				return "";
			return ((DateTime)OwnerFieldPack.Value).ToString(CustomFormat, OwnerFieldPack.CultureInfo);
		}

		public override string Text
		{
			get { return GetText(Value); }
		}
	}
}
