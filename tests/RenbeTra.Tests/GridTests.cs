using System;
using System.Globalization;
using System.Windows.Forms;
using RenbeTra.SmartFieldPackEditor;
using RenbeTra.SmartFieldPackEditor.DateTimePack;
using RenbeTra.SmartFieldPackEditor.Duration;
using Xunit;

namespace RenbeTra.Tests
{
	public class GridTests
	{
		private static DataGridView NewGrid()
		{
			DataGridView grid = new DataGridView();
			grid.Width = 400;
			grid.AllowUserToAddRows = false;
			DateTimePickerColumn date = new DateTimePickerColumn();
			date.ValueType = typeof(DateTime);
			date.DefaultCellStyle.Format = "MM/dd/yyyy";
			date.DefaultCellStyle.FormatProvider = CultureInfo.InvariantCulture;
			TimeSpanEditorColumn duration = new TimeSpanEditorColumn();
			duration.DefaultCellStyle.Format = "hh:mm:ss";
			duration.MaxDuration = TimeSpan.FromHours(99);
			grid.Columns.Add(date);
			grid.Columns.Add(duration);
			grid.Rows.Add(new DateTime(2000, 1, 1, 12, 0, 0), TimeSpan.FromMinutes(5));
			return grid;
		}

		private static void EditCell(DataGridView grid, int column, string typed)
		{
			grid.Focus();
			grid.CurrentCell = grid.Rows[0].Cells[column];
			grid.BeginEdit(false);
			FieldPackEditor editor = (FieldPackEditor)grid.EditingControl;
			editor.Focus();
			editor.SelectFirstEditableField();
			Host.Type(editor, typed);
			grid.EndEdit();
		}

		[Fact]
		public void DurationEditedInACellIsCommitted()
		{
			DataGridView grid = NewGrid();
			using (new Host(grid))
			{
				EditCell(grid, 1, "013045");
				Assert.Equal(new TimeSpan(1, 30, 45), grid.Rows[0].Cells[1].Value);
			}
		}
	}
}
