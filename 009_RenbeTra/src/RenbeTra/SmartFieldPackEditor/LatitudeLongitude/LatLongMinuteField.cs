using System;
using System.Windows.Forms;

namespace RenbeTra.SmartFieldPackEditor.LatitudeLongitude
{
	/// <summary>
	/// Minute-of-degree field for a Latitude/Longitude pack.
	/// </summary>
	public class LatLongMinuteField : NumericField
	{
		/// <summary>
		/// Default name of the section in a Latitude/Longitude FieldPack.
		/// </summary>
		public static readonly string FieldName = "Minute";
		/// <summary>
		/// Initializes a new instance of the LatLongMinuteField class.
		/// </summary>
		public LatLongMinuteField() : base(FieldName, 2, 0, 59)
		{
		}
		/// <summary>
		/// Gets the text of this field.
		/// </summary>
		public override string Text
		{
			get
			{
				// While the user is typing, the raw edit text is shown; otherwise fixed-width
				// packs pad to two digits, so 5 shows as "05".
				return !EditionInProgress && OwnerFieldPack.FixedWidth ? String.Format("{0:d2}", Value) : base.Text;
			}
		}
	}
}
