/*
 * A one-character field that shows the owning LatLongFieldPack's sign char. Typing a different
 * valid sign, incrementing or decrementing flips the sign of the field value through the pack. In
 * fixed-width mode its width is that of the widest sign char, measured once and cached in MaxSize.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace RenbeTra.SmartFieldPackEditor.LatitudeLongitude
{
    public class LatLongSignField : Field
    {
        // ********************
        // * LatLongSignField

        public static readonly string LatLongSignFieldName = "LatLongSign";

        public LatLongSignField()
        {
            Name = LatLongSignFieldName;

            MaxChars = 1;
        }

        public override Size GetSize(Graphics graphics)
        {
            if (!OwnerFieldPack.FixedWidth)
                return base.GetSize(graphics);
            else
            {
                // Measured only once; the widest sign char is kept so a sign flip does not change
                // the width.
                if (MaxSize == Size.Empty)
                {
                    if (!OwnerFieldPack.FixedWidth)
                        MaxSize = GetSize(graphics, Text);
                    else
                    {
                        Size size;
                        foreach (char c in ((LatLongFieldPack)OwnerFieldPack).SignChars)
                        {
                            size = GetSize(graphics, c.ToString());
                            if (MaxSize.Width < size.Width)
                                MaxSize = size;
                        }
                    }
                }

                return MaxSize;
            }
        }

        public override void Increment()
        {
            // The constant is zero with scale 1, and decimal equality ignores scale, so any zero
            // pack value leaves the sign as it is.
            if ((decimal)((LatLongFieldPack)OwnerFieldPack).Value == new decimal(0, 0, 0, false, 1))
                return;

            // The negated field value goes to the pack, which recomputes its own value from it.
            OwnerFieldPack.ComputeAndSetValueFromField(this, -(decimal)Value);
        }

        public override void Decrement()
        {
            // With two signs, stepping in either direction is the same flip.
            Increment();
        }

        public override bool IsValidChar(char c)
        {
            foreach (char sc in ((LatLongFieldPack)OwnerFieldPack).SignChars)
            {
                // Input is upper-cased before comparing, so lowercase keys match uppercase sign
                // chars, while a lowercase sign char would match nothing.
                if (Char.ToUpper(c) == sc)
                    return true;
            }

            return false;
        }

        // ********************

        public override void OnKeyPress(KeyPressEventArgs e, out bool outOfEdition)
        {
            // One key always ends editing, and pressing the current sign leaves the value
            // unchanged.
            outOfEdition = true;

            if (((LatLongFieldPack)OwnerFieldPack).SignChar == Char.ToUpper(e.KeyChar))
                return;

            Increment();
        }

        // ********************

        public override string Text
        {
            get
            {
                return new string(((LatLongFieldPack)OwnerFieldPack).SignChar, 1);
            }
        }
    }
}
