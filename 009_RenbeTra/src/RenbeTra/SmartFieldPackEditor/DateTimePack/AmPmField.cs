using System;
using System.Windows.Forms;

namespace RenbeTra.SmartFieldPackEditor.DateTimePack
{
	/// <summary>
	/// Defines a DateTimeField for the AM/PM designator.
	/// </summary>
	public class AmPmField : SpecialDateTimeField
	{
		/// <summary>
		/// Default name of the field in a DateTimeFieldPack.
		/// </summary>
		public static readonly string FieldName = "AmPm";

		/// <summary>
		/// Initializes a new instance of the AmPmField class.
		/// </summary>
		/// <param name="customFormat">Format of this field</param>
		public AmPmField(string customFormat) : base(FieldName, customFormat)
		{
		}
		/// <summary>
		/// Increments the value of this field.
		/// </summary>
		public override void Increment()
		{
			DateTime newValue = (DateTime) this.OwnerFieldPack.Value;
			// Hours below 12 are AM, so a step always toggles the half-day by adding or removing
			// 12 hours.
			if (newValue.Hour < 12)
			{
				this.OwnerFieldPack.Value = newValue.AddHours(12);
			}
			else
			{
				this.OwnerFieldPack.Value = newValue.AddHours(-12);
			}
		}
		/// <summary>
		/// Decrements the value of this field.
		/// </summary>
		public override void Decrement()
		{
			// With only two states, decrementing is the same toggle as incrementing.
			this.Increment();
		}
		/// <summary>
		/// Sets this field to its minimum value.
		/// </summary>
		public override void GoHome()
		{
			DateTime newValue = (DateTime) this.OwnerFieldPack.Value;
			if (newValue.Hour >= 12)
			{
				this.OwnerFieldPack.Value = newValue.AddHours(-12);
			}
		}
		/// <summary>
		/// Sets this field to its maximum value.
		/// </summary>
		public override void GoEnd()
		{
			DateTime newValue = (DateTime) this.OwnerFieldPack.Value;
			if (newValue.Hour < 12) 
			{
				this.OwnerFieldPack.Value = newValue.AddHours(12);
			}
		}
		/// <summary>
		/// Checks whether a character is valid for this field.
		/// </summary>
		/// <param name="c">Character</param>
		/// <returns>True if valid</returns>
		public override bool IsValidChar(char c)
		{
			System.Globalization.CultureInfo cultureInfo = ((DateTimeFieldPack) this.OwnerFieldPack).CultureInfo;
			// Only the first character of each designator is matched, case-insensitively; an empty
			// designator would throw here.
			char amCharacter = cultureInfo.DateTimeFormat.AMDesignator[0];
			char pmCharacter = cultureInfo.DateTimeFormat.PMDesignator[0];
			c = char.ToLower(c);
			return (char.ToLower(amCharacter) == c) || (char.ToLower(pmCharacter) == c);
		}
		/// <summary>
		/// Managed key pressed events.
		/// </summary>
		/// <param name="e">Event data</param>
		/// <param name="outOfEdition">Wether event is out of the edition</param>
		public override void OnKeyPress(KeyPressEventArgs e, out bool outOfEdition)
		{
			// Every key press ends editing; this field never keeps a partial entry.
			outOfEdition = true;
			System.Globalization.CultureInfo cultureInfo = ((DateTimeFieldPack) this.OwnerFieldPack).CultureInfo;
			char amCharacter = cultureInfo.DateTimeFormat.AMDesignator[0];
			char pmCharacter = cultureInfo.DateTimeFormat.PMDesignator[0];
			char current = ((string) this.Value)[0];
			// Only a key naming the other half-day toggles it; the key of the current half-day
			// leaves the value unchanged.
			if (current == amCharacter && (e.KeyChar == pmCharacter || e.KeyChar == char.ToLower(pmCharacter))
				|| current == pmCharacter && (e.KeyChar == amCharacter || e.KeyChar == char.ToLower(amCharacter)))
			{
				this.Increment();
			}
		}
	}
}
