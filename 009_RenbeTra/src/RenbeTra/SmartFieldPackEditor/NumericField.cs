/*
 * Integer field edited digit by digit: each keypress stores a digit value in EditionBuffer until
 * MaxChars digits are typed, and then editing ends. Committed, stepped and Home/End values go to
 * the owning pack through ComputeAndSetValueFromField rather than being set directly, and
 * Increment/Decrement wrap between MinValue and MaxValue.
 */
using System;
using System.Windows.Forms;
using System.Drawing;

namespace RenbeTra.SmartFieldPackEditor
{
	public class NumericField : Field
	{
		public NumericField(string fieldName, int maxChars, int minValue, int maxValue)
		{
			Name = fieldName;
			MaxChars = maxChars;
			MinValue = minValue;
			MaxValue = maxValue;
			Value = 0;
		}

		/// <summary>
		/// This constructor leaves MinValue and MaxValue at 0 unless they are set later, so
		/// CommitChanges would then accept only 0.
		/// </summary>
		public NumericField(string fieldName, int maxChars)
		{
			Name = fieldName;
			MaxChars = maxChars;
			Value = 0;
		}

		public int MinValue
		{
			get { return m_minValue; }
			set { m_minValue = value; }
		}

		public int MaxValue
		{
			get { return m_maxValue; }
			set { m_maxValue = value; }
		}

		public override bool IsValidChar(char c)
		{
			return (Char.IsDigit(c));
		}

		public override void OnKeyPress(KeyPressEventArgs e, out bool outOfEdition)
		{
			outOfEdition = false;
	
			EditionInProgress = true;
			// The buffer holds the digit's numeric value, not its character: '7' becomes (char)7,
			// which Text turns back into "7" through an int cast.
			EditionBuffer[CurrentTypePos] = (char)Int32.Parse(Char.ToString(e.KeyChar));
			CurrentTypePos++;
			// Typing the MaxChars-th digit ends editing and reports this through outOfEdition.
			if (CurrentTypePos == MaxChars)
			{
				EditionInProgress = false;
				outOfEdition = true;
			}
		}

		public override Size GetSize(Graphics graphics)
		{
			if (! OwnerFieldPack.FixedWidth)
				return base.GetSize(graphics);

			if (MaxSize == Size.Empty)
			{
				// Measures a run of MaxChars copies of each digit and caches the widest, since
				// digit glyphs can differ in width; this runs only while MaxSize is empty.
				for (char c = '0'; c <= '9'; c++)
				{
					Size sz = GetSize(graphics, new String(c, MaxChars));
					if (MaxSize.Width < sz.Width)
						MaxSize = sz;
				}
			}

			return MaxSize;
		}

		public override TextAlignments TextAlignment
		{
            get
            {
			    if (EditionInProgress)
				    return TextAlignments.Right;
			    else
				    return base.TextAlignment;
            }
		}

		public override string Text
		{
            get
            {
			    if (EditionInProgress)
			    {
				    string t = "";
				
				    for (int i = 0; i < CurrentTypePos; i++)
					    t += ((int)EditionBuffer[i]).ToString();

				    return t;
			    }
			    else
				    return base.Text;
            }
        }

		protected override void CommitChanges()
		{
			Int32 n = ValueCurrentlyInEdition;
			// Out-of-range input is dropped without notice, and base.CommitChanges runs either
			// way.
			if (n >= m_minValue && n <= m_maxValue)
				OwnerFieldPack.ComputeAndSetValueFromField(this, n);

			base.CommitChanges();
		}

		public override void Increment()
		{
			int Val = ValueCurrentlyInEdition;
			Val++;
			// Wraps at the bounds: with a range of 0..59, 59 steps to 0, and Decrement mirrors
			// this by stepping 0 to 59.
			if (Val == (m_maxValue + 1))
				Val = m_minValue;
			OwnerFieldPack.ComputeAndSetValueFromField(this, Val);
		}

		public override void Decrement()
		{
			int Val = ValueCurrentlyInEdition;
			Val--;
			if (Val == (m_minValue - 1))
				Val = m_maxValue;
			OwnerFieldPack.ComputeAndSetValueFromField(this, Val);
		}

		public override void GoHome()
		{
            OwnerFieldPack.ComputeAndSetValueFromField(this, m_minValue);
		}

		public override void GoEnd()
		{
			OwnerFieldPack.ComputeAndSetValueFromField(this, m_maxValue);
		}

		public virtual Int32 Parse(String str)
		{
			return Int32.Parse(str);
		}

		private int m_minValue;
		private int m_maxValue;
	}
}
