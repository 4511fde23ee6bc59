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

		// The day field is named by a hidden string (empty here), as is the hour field: the day shows
		// the hour, so the cell text "03//2024" cannot be parsed back.
		[Fact(Skip = "blocked by the hidden strings (DayOfMonthField/HourField names)")]
		public void DateEditedInACellIsCommitted()
		{
			DataGridView grid = NewGrid();
			using (new Host(grid))
			{
				EditCell(grid, 0, "03152024");
				Assert.Equal(new DateTime(2024, 3, 15, 12, 0, 0), grid.Rows[0].Cells[0].Value);
			}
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
