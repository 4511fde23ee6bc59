/*
 * Edits the fraction-of-second part of a date/time as an integer of MaxChars digits. With 'f' the
 * text is always zero-padded to a fixed width. With 'F' trailing zeros are dropped, and
 * Increment/Decrement step the last shown digit. Those steps keep the digit count in currentPos
 * and the unscaled number in currentValue until OnDeselect or OnKeyPress clears currentPos. New
 * values go through OwnerFieldPack.ComputeAndSetValueFromField.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace RenbeTra.SmartFieldPackEditor.DateTimePack
{
	public class SecondFractionField : DateTimeField
	{
		public static readonly string FieldName = "SecondFraction";
		/// <summary>
		/// -1 means no 'F' step is active; otherwise it holds the digit count fixed by the first
		/// Increment/Decrement, so later steps keep that width.
		/// </summary>
		private int currentPos = -1;
		/// <summary>
		/// Unscaled value shown while currentPos is set, e.g. 6 for a stored 600 with three digits.
		/// </summary>
		private int currentValue;

		/// <summary>
		/// The format is "f".."fffffff" or "F".."FFFFFFF" (a single letter comes as "%f"); its
		/// length gives the number of digits.
		/// </summary>
		public SecondFractionField(string customFormat)
			: base(FieldName, customFormat.TrimStart('%'), customFormat.TrimStart('%').Length, 0, (int)System.Math.Pow(10, customFormat.TrimStart('%').Length) - 1)
		{
		}

		#region method overrides

		public override Size GetSize(Graphics graphics)
		{
			if (this.CustomFormat[0] == 'f')
			{
				// The size to this field is fixed and can't exceed those of the widest digit
				if (MaxSize == Size.Empty)
				{
					// The result is cached in MaxSize, so the ten measurements run only on the
					// first call.
					for (char currentDigit = '0'; currentDigit <= '9'; currentDigit++)
					{
						Size newSize = GetSize(graphics, new string(currentDigit, MaxChars));
						if (this.MaxSize.Width < newSize.Width)
							this.MaxSize = newSize;
					}
				}
				return this.MaxSize;
			}
			// 'F' : fraction of second, but dynamic
			return base.GetSize(graphics);
		}

		public override TextAlignments TextAlignment
		{
			get
			{
				return TextAlignments.Left;
			}
		}

		protected override void CommitChanges()
		{
			this.currentValue = this.ValueCurrentlyInEdition;
			// Scales the typed digits to full width by 10^(MaxChars - CurrentTypePos): with
			// MaxChars 3 and CurrentTypePos 1, 5 becomes 500.
			bool changed = this.OwnerFieldPack.ComputeAndSetValueFromField(this,
				this.ValueCurrentlyInEdition * (int)Math.Pow(10, MaxChars - this.CurrentTypePos));
			this.EditionInProgress = false;
		}
		public override string GetText(object value)
		{
			if (this.CustomFormat[0] == 'F')
			{
				if (this.currentPos != -1)
					return this.currentValue.ToString(new string('0', this.currentPos));
				// Example with 3 digits: value 50 pads to "050" and trims to "05"; zero yields an
				// empty string.
				if ((int)value == 0)
					return "";
				string ex = "{0:" + new String('0', this.MaxChars) + "}";
				string str = string.Format(ex, (int)value);
				return str.TrimEnd('0');
			}
			string fmt = "{0:" + new String('0', this.MaxChars) + "}";
			return string.Format(fmt, (int)value);
		}

		public override string Text
		{
			get
			{
				if (this.EditionInProgress)
					return base.Text;
				return this.GetText(this.Value);
			}
		}

		public override int Parse(string str)
		{
			if (this.CustomFormat[0] == 'F')
				return int.Parse(str) * (int)System.Math.Pow(10, MaxChars - str.Length);
			return base.Parse(str);
		}

		public override void Increment()
		{
			int v;
			if (this.CustomFormat[0] == 'f')
			{
				v = int.Parse(this.Text) + 1;
				// Wraps past the top: with three digits, 999 + 1 becomes 0.
				if (v == MaxValue + 1)
					v = MinValue;
				this.OwnerFieldPack.ComputeAndSetValueFromField(this, v);
				return;
			}
			if (this.CustomFormat[0] == 'F')
			{
				// coef is the weight of the last shown digit, e.g. Text "9" with MaxChars 3 gives
				// 100; Value 900 then equals (int)(999/100.0) * 100, so it wraps to 0.
				double coef = System.Math.Pow(10, MaxChars - this.Text.Length);
				// fractions of second
				// Edge cases
				if (this.Value.Equals((int)(this.MaxValue / coef) * (int)coef))
					v = (int)((this.MinValue / coef));
				else if (this.currentPos != -1)
					v = this.currentValue + 1;
				else
					v = int.Parse(this.Text) + 1;
				if (this.currentPos == -1)
					this.currentPos = this.Text.Length;
				this.currentValue = v;
				v *= (int)coef;
				bool dummy = this.OwnerFieldPack.ComputeAndSetValueFromField(this, v);
				// The owner may store a different value; currentValue is then rebuilt from Value
				// and the editor repainted so the text matches.
				if ((int)this.Value != v)
				{
					this.currentValue = (int)((int)(this.Value) / coef);
					this.OwnerFieldPack.OwnerEditor.Invalidate();
				}
				return;
			}
			base.Increment();

		}

		public override void Decrement()
		{
			int v;
			if (this.CustomFormat[0] == 'f')
			{
				v = int.Parse(this.Text) - 1;
				if (v == MinValue - 1)
					v = MaxValue;
				this.OwnerFieldPack.ComputeAndSetValueFromField(this, v);
				return;
			}
			if (this.CustomFormat[0] == 'F')
			{
				// Mirrors Increment: from 0 with currentPos 1, Text is "0", coef is 100, and
				// (int)(999/100.0) gives 9, stored as 900.
				double coef = System.Math.Pow(10, MaxChars - this.Text.Length);
				// fractions of second
				// Edge cases
				if (this.Value.Equals(MinValue))
					v = (int)((this.MaxValue / coef));
				else if (this.currentPos != -1)
					v = this.currentValue - 1;
				else
					v = int.Parse(this.Text) - 1;

				if (this.currentPos == -1)
					this.currentPos = this.Text.Length;
				this.currentValue = v;
				v *= (int)coef;
				bool dummy = this.OwnerFieldPack.ComputeAndSetValueFromField(this, v);
				if ((int)this.Value != v)
				{
					this.currentValue = (int)((int)(this.Value) / coef);
					this.OwnerFieldPack.OwnerEditor.Invalidate();
				}
				return;
			}
			base.Decrement();
		}
		public override void OnDeselect()
		{
			// Clearing currentPos brings the 'F' text back to trimmed formatting for the next
			// selection or typed input.
			this.currentPos = -1;
			base.OnDeselect();
		}

		public override void OnKeyPress(KeyPressEventArgs e, out bool outOfEdition)
		{
			this.currentPos = -1;
			base.OnKeyPress(e, out outOfEdition);
		}
		#endregion
	}
}
