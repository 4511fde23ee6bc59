/*
 * Two-digit seconds field limited to 0..59.
 */
namespace RenbeTra.SmartFieldPackEditor.LatitudeLongitude
{
	public class LatLongSecondField : NumericField
	{
		#region Constructors
		public LatLongSecondField()
			: base(FieldName, 2, 0, 59)
		{
		}
		#endregion

		#region Field definition
		public static readonly string FieldName = "Second";
		#endregion

		#region Properties
		public override string Text
		{
			get
			{
				// Zero-padding applies only outside editing and in fixed-width packs.
				if (this.EditionInProgress || !this.OwnerFieldPack.FixedWidth)
					return base.Text;
				return string.Format("{0:00}", this.Value);
			}
		}
		#endregion

	}
}
