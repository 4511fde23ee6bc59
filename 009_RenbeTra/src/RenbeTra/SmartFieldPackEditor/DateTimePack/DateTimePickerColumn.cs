/*
 * Lets a DataGridView column show and edit DateTime values through a DataGridViewDateTimePicker
 * editing control. The column holds four options: drop-down, up-down, Delete key and Backspace
 * key. Each time editing starts, the cell reads these options from its owning column and copies
 * them onto the editor. The cell also decides which keys open the editor, and it replays the first
 * mouse click into a newly opened editor.
 */
using System;
using System.ComponentModel;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace RenbeTra.SmartFieldPackEditor.DateTimePack
{
	public class DateTimePickerColumn : DataGridViewColumn
	{
		public DateTimePickerColumn() : base(new DateTimePickerCell())
		{
		}

		/// <summary>
		/// The base clone builds a new instance whose options are back at their defaults, so each
		/// option is copied by hand here; any new option needs a line here too.
		/// </summary>
		public override object Clone() 
		{
			DateTimePickerColumn dgvc = (DateTimePickerColumn)base.Clone();
			dgvc.ShowDropDown = this.ShowDropDown;
			dgvc.ShowUpDown = this.ShowUpDown;
			dgvc.AcceptsDeleteKey = this.AcceptsDeleteKey;
			dgvc.AcceptsBackSpaceKey = this.AcceptsBackSpaceKey;
			
			return dgvc;
		}

		public override DataGridViewCell CellTemplate 
		{
			get 
			{
				return base.CellTemplate;
			}
			set 
			{
				if (value != null && 
					!value.GetType().IsAssignableFrom(typeof(DateTimePickerCell)))
				{
					throw new InvalidCastException("Must be a DateTimePickerCell");
				}
				base.CellTemplate = value;
			}
		}

		[
		Category("Appearance"),
		Browsable(true),
		DefaultValue(false)
		]
		public bool ShowUpDown
		{
			get 
			{
				return showUpDown;
			}
			set 
			{
				showUpDown=value;
			}
		}

		[
		Category("Appearance"),
		DefaultValue(true)
		]
		public bool ShowDropDown
		{
			get 
			{
				return showDropDown;
			}
			set 
			{
				showDropDown=value;
			}
		}

		[
		Category("Behavior"),
		DefaultValue(false)
		]
		public bool AcceptsDeleteKey
		{
			get 
			{
				return acceptsDeleteKey;
			}
			set 
			{
				acceptsDeleteKey=value;
			}
		}

		[
		Category("Behavior"),
		DefaultValue(false)
		]
		public bool AcceptsBackSpaceKey
		{
			get 
			{
				return acceptsBackSpaceKey;
			}
			set 
			{
				acceptsBackSpaceKey=value;
			}
		}
		private bool showUpDown = false;
		private bool showDropDown = true;
		private bool acceptsDeleteKey=false;
		private bool acceptsBackSpaceKey=false;
	}

	public class DateTimePickerCell : DataGridViewTextBoxCell
	{
		public DateTimePickerCell() : base()
		{
			// An empty NullValue makes null or DBNull cells show as blank text.
			this.Style.NullValue = "";
		}

		/// <summary>
		/// Delete and Backspace start editing only when the owning column enables them. Otherwise
		/// they fall through to the text-box cell rules. F4 and Alt+Up/Down start editing so the
		/// picker can be opened from the keyboard. The casts assume the cell sits in a
		/// DateTimePickerColumn.
		/// </summary>
		public override bool KeyEntersEditMode(KeyEventArgs e)
		{
			if (e.KeyCode == Keys.Delete)
			{
				DateTimePickerColumn c = (DateTimePickerColumn)this.DataGridView.Columns[this.ColumnIndex];
				if (c.AcceptsDeleteKey)
					return true;
			}
			else if (e.KeyCode == Keys.Back)
			{
				DateTimePickerColumn c = (DateTimePickerColumn)this.DataGridView.Columns[this.ColumnIndex];
				if (c.AcceptsBackSpaceKey)
					return true;
			}
			else if ((e.KeyCode == Keys.F4) || 
				((e.KeyCode == Keys.Down || e.KeyCode == Keys.Up) && e.Alt))
			{
				return true;
			}

			return base.KeyEntersEditMode (e);
		}

		protected override void OnMouseClick(DataGridViewCellMouseEventArgs e)
		{
			// The edit state is read before the base click, because that click may begin editing.
			bool IsIn=IsInEditMode;
			try
			{
				base.OnMouseClick(e);
			}
			catch(Exception)
			{
			}

			// If the editor was only just opened by this click, a left button down and up are sent
			// at the click position, so the same click also acts inside the picker.
			if (this.DataGridView.EditingControl != null && !IsIn)
			{
				IntPtr lParam=(IntPtr)Win32Calls.MakeLong(e.Location.X,e.Location.Y);
				IntPtr res1=Win32Calls.SendMessage(this.DataGridView.EditingControl.Handle,Win32Calls.WM_LBUTTONDOWN,IntPtr.Zero,lParam);
				IntPtr res2=Win32Calls.SendMessage(this.DataGridView.EditingControl.Handle,Win32Calls.WM_LBUTTONUP,IntPtr.Zero,lParam);
			}
		}

		public override void InitializeEditingControl(int rowIndex, object initialFormattedValue,
			DataGridViewCellStyle dataGridViewCellStyle)
		{

			if (Type.GetType("Mono.Runtime") == null) // Mono's text box cell would put its own TextBox in place of the editor
				base.InitializeEditingControl (rowIndex, initialFormattedValue, dataGridViewCellStyle);
			DataGridViewDateTimePicker ctl =
				DataGridView.EditingControl as DataGridViewDateTimePicker;

			// The value may be DBNull for a new row (see DefaultNewRowValue).
			ctl.Value = this.Value;

			DateTimePickerColumn col;
			// The options are read again at every edit start, so column changes apply from the
			// next edit.
			col = (DateTimePickerColumn)this.DataGridView.Columns[this.ColumnIndex];
			ctl.ShowDropDown=col.ShowDropDown;
			ctl.ShowUpDown=col.ShowUpDown;
			ctl.AcceptsDeleteKey=col.AcceptsDeleteKey;
			ctl.AcceptsBackSpaceKey=col.AcceptsBackSpaceKey;
		}

		public override Type EditType 
		{
			get
			{
				// The grid creates the editing control from this type, which
				// InitializeEditingControl then casts back.
				return typeof(DataGridViewDateTimePicker);
			}
		}
		public override Type ValueType 
		{
			get
			{
				return typeof(DateTime);
			}
		}
		public override object DefaultNewRowValue
		{
			get 
			{
				// New rows start with no date rather than today's, and they show blank through the
				// empty NullValue.
				return DBNull.Value;
			}
		}
	}
}
