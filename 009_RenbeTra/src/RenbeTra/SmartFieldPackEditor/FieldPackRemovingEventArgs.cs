using System;

namespace RenbeTra.SmartFieldPackEditor
{
	/// <summary>
	/// Provides data for the FieldPackRemovingEventHandler.FieldPackRemoving event.
	/// </summary>
	public class FieldPackRemovingEventArgs : EventArgs
	{
		private FieldPack fieldPack;

		/// <summary>
		/// Initializes a new instance of the FieldPackRemovingEventArgs class.
		/// </summary>
		/// <param name="fieldPack">FieldPack to remove</param>
		public FieldPackRemovingEventArgs(FieldPack fieldPack)
		{
			// The pack is held by reference so handlers can inspect the one being removed.
			this.fieldPack = fieldPack;
		}
		/// <summary>
		/// Gets the FieldPack to remove.
		/// </summary>
		public FieldPack FieldPack
		{
			get
			{
				return this.fieldPack;
			}
		}
	}
}
