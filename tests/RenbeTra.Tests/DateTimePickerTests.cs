using System;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;
using RenbeTra.SmartFieldPackEditor;
using RenbeTra.SmartFieldPackEditor.DateTimePack;
using Xunit;
using DateTimePicker = RenbeTra.SmartFieldPackEditor.DateTimePack.DateTimePicker;
using MonthCalendar = RenbeTra.SmartFieldPackEditor.DateTimePack.MonthCalendar;

namespace RenbeTra.Tests
{
	public class DateTimePickerTests
	{
		private static DateTimePicker NewPicker()
		{
			DateTimePicker picker = new DateTimePicker();
			picker.CultureInfo = CultureInfo.InvariantCulture;
			picker.Format = DateTimePickerFormat.Custom;
			picker.CustomFormat = "MM/dd/yyyy";
			picker.JumpToNextFieldOnEdition = true;
			picker.NullString = "__/__/____";
			picker.AcceptsDeleteKey = true;
			picker.Value = new DateTime(2000, 1, 1);
			return picker;
		}

		[Fact]
		public void TypedDigitsSetTheDate()
		{
			DateTimePicker picker = NewPicker();
			using (new Host(picker))
			{
				picker.Focus();
				picker.SelectFirstEditableField();
				Host.Type(picker, "03152024");
				Assert.Equal(new DateTime(2024, 3, 15), picker.Value);
			}
		}

		[Fact]
		public void DatesStayWithinMinAndMax()
		{
			DateTimePicker picker = NewPicker();
			picker.MinDate = new DateTime(1990, 1, 1);
			picker.MaxDate = new DateTime(2010, 12, 31);
			using (new Host(picker))
			{
				picker.Value = new DateTime(2020, 1, 1);
				Assert.Equal(new DateTime(2000, 1, 1), picker.Value);
				picker.Focus();
				picker.SelectFirstEditableField();
				Host.Type(picker, "06302024");
				Assert.Equal(picker.MaxDate, picker.Value);
			}
		}

		[Fact]
		public void DeleteEmptiesThePickerToItsNullString()
		{
			DateTimePicker picker = NewPicker();
			using (new Host(picker))
			{
				picker.Focus();
				picker.SelectFirstEditableField();
				Host.Key(picker, Keys.Delete);
				Assert.Null(picker.Value);
				Assert.IsType<EmptyFieldPack>(picker.SelectedField.OwnerFieldPack);
				Assert.Equal("__/__/____", picker.SelectedField.Text);
			}
		}

		[Fact]
		public void DatePickedInTheDropDownCalendarBecomesValue()
		{
			DateTimePicker picker = NewPicker();
			picker.Value = new DateTime(2024, 3, 15);
			using (new Host(picker))
			{
				picker.Focus();
				Host.Key(picker, Keys.F4);
				Assert.True(picker.IsDroppedDown);
				MonthCalendar calendar = null;
				foreach (Form form in Application.OpenForms)
					if (form is DropDownContainer)
						calendar = (MonthCalendar)((DropDownContainer)form).ContentControl;
				DateTime target = new DateTime(2024, 3, 20);
				Point day = Point.Empty;
				for (int y = 0; y < calendar.ClientSize.Height && day.IsEmpty; y += 2)
					for (int x = 0; x < calendar.ClientSize.Width && day.IsEmpty; x += 2)
					{
						MonthCalendar.HitTestInfo info = calendar.HitTest(x, y);
						if (info.Hitarea == MonthCalendar.HitArea.DayNumber && info.DateTime == target)
							day = new Point(x + 2, y + 2);
					}
				Host.Click(calendar, day);
				Assert.Equal(target, picker.Value);
				Assert.False(picker.IsDroppedDown);
			}
		}
	}
}
