using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace RenbeTra.SmartFieldPackEditor.DateTimePack
{
	/// <summary>
	/// Represent the MonthCalendar forDateTimePickerEditor class
	/// </summary>
	[ToolboxItem(false)]
	public class MonthCalendarDropDown : MonthCalendar, IDropDownContent
	{
		private DropDownContainer container = null;
		private object initialValue;
		private DateTimePicker dateTimePicker;
		private bool autoUpdateDateTimePicker = true;

		/// <summary>
		/// Initializes a new instance of the MonthCalendarDropDown class.
		/// </summary>
		/// <param name="minValue">Minimum selectable date</param>
		/// <param name="maxValue">Maximum selectable date</param>
		public MonthCalendarDropDown(DateTime minValue, DateTime maxValue)
		{
			this.BorderStyle = BorderStyle.None;
			this.MinDate = minValue;
			this.MaxDate = maxValue;
		}
		/// <summary>
		/// Sets the AutoUpdateDateTimePicker property.
		/// </summary>
		public bool AutoUpdateDateTimePicker
		{
			set
			{
				this.autoUpdateDateTimePicker = value;
			}
		}
		/// <summary>
		/// Always reports the calendar as dropped down.
		/// </summary>
		public override bool IsDroppedDown
		{
			get
			{
				return true;
			}
		}
		private bool ValueHasChanged(object value)
		{
			// Null and non-null values count as different; two non-null values are compared with
			// Equals.
			return this.dateTimePicker.Value == null && value != null
				|| this.dateTimePicker.Value != null && value == null
				|| this.dateTimePicker.Value != null && value != null && !this.dateTimePicker.Value.Equals(value);
		}

		/// <summary>
		/// Called wheb Clear is clicked.
		/// </summary>
		protected override void OnClearButtonClicked()
		{
			if (this.ValueHasChanged(this.Value))
			{
				this.dateTimePicker.Value = this.Value;
			}
			base.OnClearButtonClicked();
		}
		/// <summary>
		/// Called when Today is clicked.
		/// </summary>
		protected override void OnTodayButtonClicked()
		{
			if (this.ValueHasChanged(this.Value))
			{
				this.dateTimePicker.Value = null;
			}
			base.OnTodayButtonClicked();
		}
		/// <summary>
		/// Called when value is changed.
		/// </summary>
		protected override void OnValueChanged()
		{
			// With auto-update off, the picker follows the calendar only when a day number was
			// clicked, not while browsing months.
			if (this.autoUpdateDateTimePicker || this.MouseClickArea.Hitarea == HitArea.DayNumber)
			{
				if (this.dateTimePicker != null && this.ValueHasChanged(this.Value))
				{
					this.dateTimePicker.Value = this.Value;
				}
			}
			base.OnValueChanged();
		}
		/// <summary>
		/// Called before value changes occur.
		/// </summary>
		/// <param name="sender">Source of the event</param>
		/// <param name="e">Event data</param>
		protected override void OnValueChanging(object sender, ValueChangingEventArgs e)
		{
			// The change is forwarded only when it alters the picker value and comes from
			// auto-update or a direct click on a day, Today or Clear.
			if (this.ValueHasChanged(e.NewValue) && (this.autoUpdateDateTimePicker 
				|| this.MouseClickArea.Hitarea == HitArea.ClearButton 
				|| this.MouseClickArea.Hitarea == HitArea.TodayButton 
				|| this.MouseClickArea.Hitarea == HitArea.DayNumber))
			{
				this.dateTimePicker.OnValueChanging(sender, e);
				base.OnValueChanging(sender, e);
			}
		}
		private void OnMouseUp(object sender, MouseEventArgs e)
		{
			if (this.MouseClickArea.Hitarea == HitArea.TodayButton)
			{
				// Today on a cleared picker may leave the value unchanged, so it is assigned here
				// explicitly.
				if (this.dateTimePicker.Value == null)
				{
					this.dateTimePicker.Value = this.Value;
				}
			}

			if (this.MouseClickArea.Hitarea == HitArea.DayNumber 
				|| this.MouseClickArea.Hitarea == HitArea.TodayButton
				|| this.MouseClickArea.Hitarea == HitArea.ClearButton)
			{
				// A final click on a day, Today or Clear pushes the value and closes the
				// drop-down.
				this.OnValueChanged();
				this.container.FireMustBeClosedEvent(false);
			}
		}
		/// <summary>
		/// Sets the container property.
		/// </summary>
		public DropDownContainer DropDownContainer
		{
			set
			{
				this.container = value;
				// The handler is added each time the container is set, so it should be set only
				// once.
				this.MouseUp += new MouseEventHandler(this.OnMouseUp);
				this.OnDropDownContainerSet();
			}
		}

		private void OnDropDownContainerSet()
		{
			if (this.container != null)
			{
				// The container takes the draw manager's region, if any, so its outline matches
				// the calendar; it is refreshed on resize.
				Region r = DrawManager.GetRegion();
				if (r != null)
				{
					this.container.Region = r;
				}
			}
		}
		/// <summary>
		/// Called when size has changed.
		/// </summary>
		/// <param name="e">Event data</param>
		protected override void OnSizeChanged(EventArgs e)
		{
			this.OnDropDownContainerSet();
			base.OnSizeChanged (e);
		}
		/// <summary>
		/// Sets the DateTimePickerEditor property.
		/// </summary>
		public FieldPackEditor Editor
		{
			set
			{
				this.dateTimePicker = value as DateTimePicker;
				// The picker value at opening is kept so Escape can restore it.
				this.initialValue = dateTimePicker.Value;
			}
		}

		/// <summary>
		/// Called in order to intercept key pressed.
		/// </summary>
		/// <param name="e">Event data</param>
		protected override void OnKeyDown(KeyEventArgs e)
		{
			if (e.KeyData == Keys.Escape)
			{
				// Escape puts back the value held when the editor was set, then closes without
				// confirming.
				this.Value = this.initialValue;
				this.container.FireMustBeClosedEvent(false);
			}
			base.OnKeyDown (e);
		}
		/// <summary>
		/// Is not used.
		/// </summary>
		/// <returns>Always -1</returns>
		public int GetSelectedIndex()
		{
			return -1;
		}
	}
}
