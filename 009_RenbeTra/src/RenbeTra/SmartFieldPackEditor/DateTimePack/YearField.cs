using System;
using System.Globalization;

namespace RenbeTra.SmartFieldPackEditor.DateTimePack
{
	/// <summary>
	/// Defines a DateTimeField for a year.
	/// </summary>
	public class YearField : DateTimeField
	{
		/// <summary>
		/// Default name of the field in a DateTimeFieldPack.
		/// </summary>
		public static readonly string FieldName = "Year";

		/// <summary>
		/// Initializes a new instance of the YearField class.
		/// </summary>
		public YearField(string customFormat) : base(FieldName, customFormat, 4)
		{
		}

		private void RefreshMinMax()
		{
			// The year limits mirror the pack's MinValue and MaxValue, so they must be refreshed
			// whenever those change.
			this.MinValue = ((DateTime) ((DateTimeFieldPack) this.OwnerFieldPack).MinValue).Year;
			this.MaxValue = ((DateTime) ((DateTimeFieldPack) this.OwnerFieldPack).MaxValue).Year;
		}
		/// <summary>
		/// Sets the owner of this field.
		/// </summary>
		public override FieldPack OwnerFieldPack
		{
			get
			{
				return base.OwnerFieldPack;
			}
			set
			{
				base.OwnerFieldPack = value;
				this.RefreshMinMax();
				// These handlers are attached on every assignment, so setting the owner twice
				// subscribes twice.
				this.OwnerFieldPack.ValueChanged += new EventHandler(this.OnValueChanged);
				this.OwnerFieldPack.MinValueChanged += new EventHandler(this.OnMinValueChanged);
				this.OwnerFieldPack.MaxValueChanged += new EventHandler(this.OnMaxValueChanged);
			}
		}
		private void OnMaxValueChanged(object sender, EventArgs e)
		{
			this.RefreshMinMax();
		}
		private void OnMinValueChanged(object sender, EventArgs e)
		{
			this.RefreshMinMax();
		}
		private void OnValueChanged(object sender, EventArgs e)
		{
			// A value change can alter the pack limits as well, so the year bounds are recomputed
			// here too.
			this.RefreshMinMax();
		}
		/// <summary>
		/// Commits the current changes in the value.
		/// </summary>
		protected override void CommitChanges() 
		{
			Calendar calendar = this.OwnerFieldPack.CultureInfo.Calendar;
			int newYear = this.ValueCurrentlyInEdition;
			// A year below both 100 and MinValue is taken as a two-digit year and expanded with
			// the calendar's TwoDigitYearMax window.
			if (newYear < Math.Min(100,this.MinValue))
			{
				int c = calendar.TwoDigitYearMax / 100;
				// With TwoDigitYearMax 2029, 29 becomes 2029 and 30 becomes 1930.
				newYear = (c - (newYear <= calendar.TwoDigitYearMax % 100 ? 0 : 1)) * 100 + newYear;
			}
			this.OwnerFieldPack.ComputeAndSetValueFromField(this, newYear);
			// The edit flag is cleared only after the value is pushed, so Text then formats the
			// committed year.
			this.EditionInProgress = false;
		}
		/// <summary>
		/// Gets the text which represent this field.
		/// </summary>
		/// <param name="value">Value to get a text from</param>
		/// <returns>String that represent this field according to its value</returns>
		public override string GetText(object value)
		{
			if (this.CustomFormat == "y")
			{
				// Short formats keep only the low digits, so with "yy" the year 2007 shows as
				// "07".
				return string.Format("{0:d1}", ((int) value) % 10);
			}
			if (this.CustomFormat == "yy")
			{
				return string.Format("{0:d2}", ((int) value) % 100);
			}
			if (this.CustomFormat == "yyy")
			{
				return string.Format("{0:d3}", ((int) value) % 1000);
			}
			if (this.CustomFormat == "yyyy")
			{
				return string.Format("{0:d4}", value);
			}
			return "";
		}
		/// <summary>
		/// Gets the text which represent this field.
		/// </summary>
		public override string Text
		{
			get
			{
				if (this.EditionInProgress)
				{
					return base.Text;
				}
				return this.GetText(this.Value);
			}
		}
	}
}
