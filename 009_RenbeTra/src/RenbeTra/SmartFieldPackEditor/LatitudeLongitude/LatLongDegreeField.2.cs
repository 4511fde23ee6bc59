namespace RenbeTra.SmartFieldPackEditor.LatitudeLongitude
{
	public partial class LatLongDegreeField
	{
		/// <summary>Degrees from 0 to maxDegrees (90 for a latitude, 180 for a longitude).</summary>
		public LatLongDegreeField(int maxDegrees)
			: base(FieldName, maxDegrees.ToString().Length, 0, maxDegrees)
		{
		}
	}
}
