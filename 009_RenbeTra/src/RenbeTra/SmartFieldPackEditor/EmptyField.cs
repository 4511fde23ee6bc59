namespace RenbeTra.SmartFieldPackEditor
{
	/// <summary>
	/// Represents an empty field at the end of a FieldPack.
	/// </summary>
	public class EmptyField : Field
	{
		/// <summary>
		/// Default name of an empty field.
		/// </summary>
		public static readonly string EmptyFieldName = "";

		/// <summary>
		/// Initializes a new instance of the EmptyField class.
		/// </summary>
		public EmptyField()
		{
			// An empty name and read-only flag keep this trailing field from being edited or
			// looked up as a real section.
			this.Name = EmptyFieldName;
			this.ReadOnly = true;
		}
	}
}
