using System;
using System.Drawing;
using System.Windows.Forms;
using RenbeTra.SmartFieldPackEditor.DateTimePack;
using RenbeTra.SmartFieldPackEditor.Duration;
using RenbeTra.SmartFieldPackEditor.IpAddressPack;
using RenbeTra.SmartFieldPackEditor.LatitudeLongitude;
using DateTimePicker = RenbeTra.SmartFieldPackEditor.DateTimePack.DateTimePicker;

namespace RenbeTra.Example
{
	/// <summary>The four field-pack editors and a grid with a date and a duration column.</summary>
	public class ExampleForm : Form
	{
		public ExampleForm()
		{
			Text = "Field-pack editors";
			ClientSize = new Size(460, 330);

			DateTimePicker date = new DateTimePicker();
			date.Format = DateTimePickerFormat.Custom;
			date.CustomFormat = "MM/dd/yyyy";
			date.NullString = "__/__/____";
			date.AcceptsDeleteKey = true;
			date.AcceptsBackSpaceKey = true;
			date.JumpToNextFieldOnEdition = true;
			AddRow("Date", date, 10);

			TimeSpanEditor duration = new TimeSpanEditor();
			duration.Format = TimeSpanEditor.TimeSpanEditorFormat.Custom;
			duration.CustomFormat = "hh:mm:ss";
			duration.MaxDuration = TimeSpan.FromHours(99);
			duration.Value = new TimeSpan(1, 30, 0);
			AddRow("Duration", duration, 40);

			LatLongEditor position = new LatLongEditor();
			position.LatitudeVisibility = true;
			position.LongitudeVisibility = true;
			position.Latitude = 48.8566m;
			position.Longitude = 2.3522m;
			AddRow("Position", position, 70);

			IpAddressEditor address = new IpAddressEditor();
			address.SetAddress(127, 0, 0, 1);
			AddRow("Address", address, 100);

			DataGridView grid = new DataGridView();
			grid.Location = new Point(10, 135);
			grid.Size = new Size(440, 185);
			DateTimePickerColumn dateColumn = new DateTimePickerColumn();
			dateColumn.HeaderText = "Date";
			dateColumn.ValueType = typeof(DateTime);
			dateColumn.DefaultCellStyle.Format = "MM/dd/yyyy";
			TimeSpanEditorColumn durationColumn = new TimeSpanEditorColumn();
			durationColumn.HeaderText = "Duration";
			durationColumn.DefaultCellStyle.Format = "hh:mm:ss";
			durationColumn.MaxDuration = TimeSpan.FromHours(99);
			grid.Columns.Add(dateColumn);
			grid.Columns.Add(durationColumn);
			grid.Rows.Add(DateTime.Today, new TimeSpan(0, 45, 0));
			grid.Rows.Add(DateTime.Today.AddDays(1), new TimeSpan(2, 15, 30));
			Controls.Add(grid);
		}

		private void AddRow(string label, Control editor, int top)
		{
			Label caption = new Label();
			caption.Text = label;
			caption.Location = new Point(10, top + 3);
			caption.AutoSize = true;
			Controls.Add(caption);
			editor.Location = new Point(90, top);
			editor.Width = 250;
			Controls.Add(editor);
		}

		[STAThread]
		public static void Main()
		{
			Application.EnableVisualStyles();
			Application.Run(new ExampleForm());
		}
	}
}
