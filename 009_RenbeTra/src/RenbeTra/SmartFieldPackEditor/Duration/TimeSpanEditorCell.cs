/*
 * A DataGridView cell that edits and displays durations through a DataGridViewTimeSpanEditor. The
 * owning TimeSpanEditorColumn supplies the settings: InitializeEditingControl copies them onto the
 * editing control, KeyEntersEditMode reads its Delete and Backspace flags, and GetFormattedValue
 * uses its bounds to render text. Stored values are converted by GetTimeSpan on the way into the
 * editor and by ParseFormattedValue on the way back, with DBNull standing for an empty cell. The
 * column is cast without checking, so the cell works only inside a TimeSpanEditorColumn.
 */
using System;
using System.Windows.Forms;
using System.ComponentModel;
using System.Drawing.Design;

namespace RenbeTra.SmartFieldPackEditor.Duration
{
	public class TimeSpanEditorCell : DataGridViewTextBoxCell
	{
		public TimeSpanEditorCell()
		{
			// An empty NullValue makes DBNull and null cells show as blank text.
			Style.NullValue = "";
		}

		/// <summary>
		/// Delete or Backspace starts editing only when the column allows it; every other key
		/// follows the base rules.
		/// </summary>
		public override bool KeyEntersEditMode(KeyEventArgs e)
		{
			if(e.KeyCode == Keys.Delete)
			{
				TimeSpanEditorColumn col = (TimeSpanEditorColumn)DataGridView.Columns[ColumnIndex];
				if (col.AcceptsDeleteKey) return true;
			}
			else if(e.KeyCode == Keys.Back)
			{
				TimeSpanEditorColumn col = (TimeSpanEditorColumn)DataGridView.Columns[ColumnIndex];
				if (col.AcceptsBackSpaceKey) return true;
			}
			return base.KeyEntersEditMode(e);
		}

		protected override void OnMouseClick(DataGridViewCellMouseEventArgs e)
		{
			// Captured before the base click, which may put the cell into edit mode.
			bool firstTime = !IsInEditMode;

			base.OnMouseClick(e);

			// On the click that opens the editor, the same point is sent again as a left-button
			// down and up pair to the editing control, so that the first click also lands inside
			// the editor.
			if (DataGridView.EditingControl != null && firstTime)
			{
				// Manage clicks on editing control
				int lParam = Win32Calls.MakeLong(e.Location.X, e.Location.Y);
				Win32Calls.SendMessage(DataGridView.EditingControl.Handle, Win32Calls.WM_LBUTTONDOWN, IntPtr.Zero, (IntPtr)lParam);
				IntPtr r = Win32Calls.SendMessage(DataGridView.EditingControl.Handle, Win32Calls.WM_LBUTTONUP, IntPtr.Zero, (IntPtr)lParam);
			}
		}
		public override void InitializeEditingControl(int rowIndex, object initialFormattedValue, DataGridViewCellStyle dataGridViewCellStyle)
		{
			if (Type.GetType("Mono.Runtime") == null) // Mono's text box cell would put its own TextBox in place of the editor
				base.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle);
			DataGridViewTimeSpanEditor editor = DataGridView.EditingControl as DataGridViewTimeSpanEditor;
			// A null or DBNull value clears the editor and resets the field pack's PreviousValue
			// to zero.
			if (Value == System.DBNull.Value || Value == null)
			{
				editor.Value = null;
				editor.GetFieldPack(TimeSpanFieldPack.FieldPackName).PreviousValue = TimeSpan.Zero;
			}
			else
				editor.Value = GetTimeSpan(Value);

			// Column settings are copied on every initialization, because the grid reuses one
			// editing control across cells.
			TimeSpanEditorColumn col = (TimeSpanEditorColumn)DataGridView.Columns[ColumnIndex];
			editor.AcceptsDeleteKey = col.AcceptsDeleteKey;
			editor.AcceptsBackSpaceKey = col.AcceptsBackSpaceKey;
			editor.ShowUpDown = col.ShowUpDown;
			editor.MinDuration = col.MinDuration;
			editor.MaxDuration = col.MaxDuration;
         editor.ChangeValueAtFieldBounds = col.ChangeValueAtFieldBounds;
         editor.ShowCheckBox = col.ShowCheckBox;
         // Nullify mode is set only when the column shows the check box.
         if (col.ShowCheckBox) editor.CheckBoxMode = FieldPackEditor.CheckBoxModes.Nullify;
		}
		public override Type EditType
		{
			get
			{
				// Return the type of the editing contol that TimeSpanEditorCell uses.
				return typeof(DataGridViewTimeSpanEditor);
			}
		}
		public override Type ValueType
		{
			get
			{
				// Return the type of the value that TimeSpanEditorCell contains.
				return typeof(TimeSpan);
			}
		}
		/// <summary>
		/// Converts by ValueType: a double counts seconds, a long counts ticks, and a TimeSpan
		/// passes through. With ValueType as defined here only the TimeSpan branch runs; with
		/// double, 90.0 would give 1 min 30 s. A failed cast falls through to the
		/// NotSupportedException, which names the value's type.
		/// </summary>
		TimeSpan GetTimeSpan(object val)
		{
			try
			{
				if (ValueType == typeof(double)) return TimeSpan.FromSeconds((double)val);
				if (ValueType == typeof(long)) return TimeSpan.FromTicks((long)val);
				if (ValueType == typeof(TimeSpan)) return (TimeSpan)val;
			}
			catch { }
			throw new NotSupportedException("Value cannot be converted to a DateTime. " + val.GetType().Name + ".");
		}
		/// <summary>
		/// New rows start empty, not at a zero duration.
		/// </summary>
		public override object DefaultNewRowValue
		{
			get
			{
				return DBNull.Value;
			}
		}

		/// <summary>
		/// The result comes from the editing control, not from formattedValue. A null editor value
		/// is stored as DBNull; otherwise 90 s would become 90.0 as a double, 900000000 as long
		/// ticks, or stay a TimeSpan.
		/// </summary>
		public override object ParseFormattedValue(object formattedValue, DataGridViewCellStyle cellStyle, TypeConverter formattedValueTypeConverter, TypeConverter valueTypeConverter)
		{
			DataGridViewTimeSpanEditor editor = DataGridView.EditingControl as DataGridViewTimeSpanEditor;
			if (editor.Value == null) return DBNull.Value;
			if (ValueType == typeof(double))
			{
				return ((TimeSpan)editor.Value).TotalSeconds;
			}
			if (ValueType == typeof(long))
				return ((TimeSpan)editor.Value).Ticks;
			if (ValueType == typeof(TimeSpan))
				return editor.Value;

			throw new NotSupportedException(ValueType.ToString() + " is not supported.");
		}

		protected override object GetFormattedValue(object value, int rowIndex, 
			ref DataGridViewCellStyle cellStyle, 
			TypeConverter valueTypeConverter, 
			TypeConverter formattedValueTypeConverter, 
			DataGridViewDataErrorContexts context) 
		{
			if (value == DBNull.Value || value == null)
				// Return the null value without converting it.
				return cellStyle.NullValue;

			// Format the value using the format specified in the cell style.
			TimeSpanEditorColumn editcol = (TimeSpanEditorColumn)DataGridView.Columns[ColumnIndex];
			// A fresh field pack is built on each call to render the value with the style's Format
			// within the column's bounds.
			TimeSpanFieldPack fieldPack = new TimeSpanFieldPack(cellStyle.Format, editcol.MinDuration, editcol.MaxDuration);
			fieldPack.Value = GetTimeSpan(value);
			return fieldPack.Text;
		}
	}
}
