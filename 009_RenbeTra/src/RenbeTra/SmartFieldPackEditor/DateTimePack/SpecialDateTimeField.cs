/*
 * Holds date/time sub-fields that collect typed digits in an edit buffer until the field's
 * character limit is reached, then hand the assembled number to the owning pack on commit.
 * TimeZoneField instead shows the owner's whole DateTime through a custom format string.
 */
using System;
using System.Windows.Forms;

namespace RenbeTra.SmartFieldPackEditor.DateTimePack
{
    public class SpecialDateTimeField : Field
    {
        // ********************
        // * SpecialDateTimeField

        private string m_CustomFormat = "";

        public SpecialDateTimeField(string name, string customFormat)
        {
            Name = name;
            m_CustomFormat = customFormat;
        }

        // ********************

        protected string CustomFormat
        {
            get { return m_CustomFormat; }
        }

        // ********************

        protected override int ValueCurrentlyInEdition
        {
            get
            {
                // -1 means no digit has been typed yet, so the committed Value is reported.
                // Otherwise the typed digits are read as a base-10 number: a buffer {1,2} with
                // CurrentTypePos 2 gives 1*10 + 2 = 12.
                if (CurrentTypePos == -1)
                    return (int)Value;
                else
                {
                    int val = 0;
                    for (int i = 0; i < CurrentTypePos; i++)
                        val += EditionBuffer[i] * (int)(Math.Pow(10, (double)(CurrentTypePos - i - 1)));
                    return val;
                }
            }
        }

        protected override void CommitChanges()
        {
            // Hands the assembled number to the owning pack, which rebuilds its own value from it,
            // before the base commit runs.
            OwnerFieldPack.ComputeAndSetValueFromField(this, ValueCurrentlyInEdition);

            base.CommitChanges();
        }

        // ********************

        public override void OnKeyPress(KeyPressEventArgs e, out bool outOfEdition)
        {
            outOfEdition = false;

            EditionInProgress = true;

            // Stores the digit's numeric value (0–9), not its character code, because
            // ValueCurrentlyInEdition multiplies the entries directly.
            EditionBuffer[CurrentTypePos] = (char)int.Parse(Char.ToString(e.KeyChar));

            CurrentTypePos++;

            // Once MaxChars digits are typed, editing ends and the caller is told to leave the
            // field.
            if (CurrentTypePos == MaxChars)
            {
                EditionInProgress = false;

                outOfEdition = true;
            }
        }

        // ********************
    }

    public class TimeZoneField : SpecialDateTimeField
    {
        public static readonly string FieldName = "TimeZone";

        public TimeZoneField(string customFormat)
            : base(FieldName, customFormat)
        {

        }

        public override string Text
        {
            get
            {
                // Renders the owner's whole DateTime rather than a single field value, using the
                // custom format and the pack's culture.
                DateTime dt = (DateTime)OwnerFieldPack.Value;

                return dt.ToString(CustomFormat,
                    ((DateTimeFieldPack)OwnerFieldPack).CultureInfo);
            }
        }
    }
}
