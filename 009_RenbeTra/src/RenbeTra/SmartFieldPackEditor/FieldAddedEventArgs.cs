using System;

namespace RenbeTra.SmartFieldPackEditor
{
	/// <summary>
	/// Provides data for the IFieldPackEditorParent.FieldAdded event.
	/// </summary>
	public class FieldAddedEventArgs : EventArgs
	{
		private Field field;
		/// <summary>
		/// Initializes a new instance of the FieldAddedEventArgs class.
		/// </summary>
		/// <param name="field">Field added</param>
		public FieldAddedEventArgs(Field field)
		{
			// The reference is kept as given; handlers see the same Field instance that was added.
			this.field = field;
		}
		/// <summary>
		/// Gets the field added.
		/// </summary>
		public Field Field
		{
			get
			{
				return this.field;
			}
		}
	}
}
