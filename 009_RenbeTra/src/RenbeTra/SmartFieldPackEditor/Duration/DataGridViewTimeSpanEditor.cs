/*
 * Adapts the time-span editor to act as a DataGridView cell editing control. The grid assigns the
 * row index and EditingControlDataGridView, then applies the cell style, which switches to Custom
 * format using the cell's format string and takes the cell's null text. It then calls
 * PrepareEditingControlForEdit. Value changes and in-progress field edits set the valueChanged
 * flag and mark the current cell dirty, but only once a grid is attached. Enter, Tab and
 * validation commit pending field edits before the base handling runs.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace RenbeTra.SmartFieldPackEditor.Duration
{
	[ToolboxItem(false)]
	public class DataGridViewTimeSpanEditor : TimeSpanEditor, IDataGridViewEditingControl
	{
		int rowIndex;
		DataGridView dataGridView;
		bool valueChanged = false;

		public DataGridViewTimeSpanEditor():base()
		{
		}

		#region IDataGridViewEditingControl Members

		public object EditingControlFormattedValue
		{
			get
			{
				// A null or DBNull value is reported as NullString, so the grid gets the same
				// placeholder text the editor shows.
				if (Value == null || Value == DBNull.Value)
					return NullString;
				else
					return Text;
			}
			set
			{
				// Non-string values are ignored. An empty string clears the value, and any other
				// text is parsed by the time-span field pack.
				if (value is string)
				{
					if ((value as string).Length == 0)
					{
						Value = null;
						return;
					}

					TimeSpanFieldPack fp = (TimeSpanFieldPack)GetFieldPack(TimeSpanFieldPack.FieldPackName);

					Value = fp.Parse((string)value);
				}
			}
		}

		public object GetEditingControlFormattedValue(DataGridViewDataErrorContexts context)
		{
			return EditingControlFormattedValue;
		}

		public virtual void ApplyCellStyleToEditingControl(DataGridViewCellStyle dataGridViewCellStyle)
		{
			Format = TimeSpanEditorFormat.Custom;
			CustomFormat = dataGridViewCellStyle.Format;
			BackColor = dataGridViewCellStyle.BackColor;
			ForeColor = dataGridViewCellStyle.ForeColor;
			Font = dataGridViewCellStyle.Font;

			NullString = dataGridViewCellStyle.NullValue as string;
		}

		public int EditingControlRowIndex
		{
			get
			{
				return rowIndex;
			}
			set
			{
				rowIndex = value;
			}
		}

		public virtual bool EditingControlWantsInputKey(Keys key, bool dataGridViewWantsInputKey)
		{
			// Escape, Tab, Return and F2 are handed to the grid, and every other key stays with
			// the control.
			switch (key & Keys.KeyCode)
			{
				case Keys.Escape:
				case Keys.Tab:
				case Keys.Return:
				case Keys.F2:
					return false;
			}

			return true;
		}

		public virtual void PrepareEditingControlForEdit(bool selectAll)
		{
			FieldPack fp = GetFieldPack(TimeSpanFieldPack.FieldPackName);

			// No separator gap and no border, so the fields are drawn flush inside the cell.
			fp.FieldSeparatorWidth = 0;

			BorderStyle = BorderStyle.None;
			FixedWidth = false;

			JumpToNextFieldOnEdition = true;

			SelectFirstEditableField();

		}

		public bool RepositionEditingControlOnValueChange
		{
			get
			{
				return false;
			}
		}

		public DataGridView EditingControlDataGridView
		{
			get
			{
				return dataGridView;
			}
			set
			{
				dataGridView = value;
			}
		}

		public bool EditingControlValueChanged
		{
			get
			{
				return valueChanged;
			}
			set
			{
				valueChanged = value;
			}
		}

		public Cursor EditingPanelCursor
		{
			get
			{
				return Cursor;
			}
		}


		#endregion

		protected override void OnValueChanged(FieldPack fieldPack, EventArgs eventargs)
		{
			if (EditingControlDataGridView != null)
			{
				valueChanged = true;
				EditingControlDataGridView.NotifyCurrentCellDirty(true);
			}

			base.OnValueChanged(fieldPack, eventargs);
		}

		protected override void OnKeyUp(KeyEventArgs e)
		{
			// Marks the cell dirty while a field is still mid-edit, so typing is reported before
			// the field commits a value.
			if (EditingControlDataGridView != null)
				if (SelectedField != null)
					if (SelectedField.EditionInProgress)
					{
						valueChanged = true;
						EditingControlDataGridView.NotifyCurrentCellDirty(true);
					}

			base.OnKeyUp(e);
		}

		protected override bool ProcessDialogKey(Keys keyData)
		{
			switch (keyData & Keys.KeyCode)
			{
				case Keys.Enter:
				case Keys.Tab:
					CommitChanges();
					break;
			}

			return base.ProcessDialogKey(keyData);
		}

		protected override void OnValidating(CancelEventArgs e)
		{
			CommitChanges();
			base.OnValidating(e);
		}
	}
}
