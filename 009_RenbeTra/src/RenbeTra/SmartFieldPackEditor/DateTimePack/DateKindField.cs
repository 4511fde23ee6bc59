using System;
using System.Windows.Forms;

namespace RenbeTra.SmartFieldPackEditor.DateTimePack
{
	/// <summary>
	/// Field that rpresent the kind (local or UTC) of a DateTimeFieldPack value.
	/// </summary>
	public class DateKindField : SpecialDateTimeField
	{
		/// <summary>
		/// Default name of the field in a DateTimeFieldPack.
		/// </summary>
		public static readonly string FieldName = "Kind";

		/// <summary>
		/// Initializes a new instance of the DateKindField class.
		/// </summary>
		/// <param name="customFormat">Format to display the Kind.</param>
		public DateKindField(string customFormat) : base(FieldName, customFormat)
		{
		}
		/// <summary>
		/// Forces selectable value to false.
		/// </summary>
		public override bool Selectable
		{
			get
			{
				// The kind is derived from the pack value, so this field can never receive the
				// caret; the setter ignores assignments.
				return false;
			}
			set
			{
			}
		}
		/// <summary>
		/// Gets the text which represent this field.
		/// </summary>
		public override string Text
		{
			get
			{
				// The kind is read from the owning pack's value, not stored here, so it always
				// follows the current DateTime.
				DateTime date = (DateTime) OwnerFieldPack.Value;
				if (date.Kind == DateTimeKind.Unspecified)
				{
					// Unspecified kind shows nothing, so the field takes no visible width.
					return "";
				}
				else if (date.Kind == DateTimeKind.Utc)
				{
					return "Z";
				}
				else
				{
					// Local kind shows the culture-formatted offset, for example "+02:00".
					return date.ToString("zzz", ((DateTimeFieldPack) OwnerFieldPack).CultureInfo);
				}
			}
		}
	}
}
