using System;

namespace RenbeTra.SmartFieldPackEditor.DateTimePack
{
	/// <summary>
	/// Shows the era ("gg") of the pack's date in its culture.
	/// </summary>
	public class EraField : SpecialDateTimeField
	{
		public static readonly string FieldName = "Era";

		public EraField(string customFormat) : base(FieldName, customFormat)
		{
			Selectable = false;
			Typeable = false;
		}

		public override string Text
		{
			get
			{
				DateTime dt = (DateTime)OwnerFieldPack.Value;
				return dt.ToString(CustomFormat, ((DateTimeFieldPack)OwnerFieldPack).CultureInfo);
			}
		}
	}
}
