/*
 * Builds the field layout of a latitude editor from the VisibleFields mode and Precision. The
 * layout is a sign field, a degree field limited to 90, optional minute and second fields with
 * their separators, an optional decimal precision field, and a closing unit symbol. The range is
 * fixed at -90 to 90. While the fields are rebuilt, the owning editor, if set, is held in update
 * mode. It is then laid out again. Values at or above zero show N as their sign, and values below
 * zero show S.
 */
using System;
using System.Drawing.Design;

namespace RenbeTra.SmartFieldPackEditor.LatitudeLongitude
{
    public class LatitudeFieldPack : LatLongFieldPack
    {
        public LatitudeFieldPack(LatLongEditor.VisibleFieldsMode visibleFields, int precision)
            : base(visibleFields, precision)
        {
            Name = FieldPackName;
        }
        public static readonly string FieldPackName = "Latitude";

        /// <summary>
        /// Both sign letters are listed here, matching the two characters SignChar can return.
        /// </summary>
        static private char[] _signs = { 'N', 'S' };

        protected override void RecreateFields()
        {
            if (OwnerEditor != null)
                OwnerEditor.BeginUpdate();
            // Remove existing fields
            ClearFields();

            // Format latitude in degrees 
            MinValue = (decimal)(-90);
            MaxValue = (decimal)90;

            // Add degrees field
            AddField(new LatLongSignField());
            AddField(new LatLongDegreeField(90));

            //ADD MINUTES IF DEG_MIN or DEG_MIN_SEC 
            if (VisibleFields == LatLongEditor.VisibleFieldsMode.DegMin
                || VisibleFields == LatLongEditor.VisibleFieldsMode.DegMinSec)
            {
                AddField(new StaticField("°"));
                AddField(new LatLongMinuteField());
                //ADD SECOND IF DEG_MIN_SEC 
                if (VisibleFields == LatLongEditor.VisibleFieldsMode.DegMinSec)
                {
                    AddField(new StaticField("'"));
                    AddField(new LatLongSecondField());
                }
            }
            //ADD PRECISION
            if (Precision > 0)
            {
                AddField(new StaticField("."));
                AddField(new LatLongPrecisionField(Precision));
                // The step is one second of a degree (1/3600) divided by 10 to the power
                // Precision, so Precision 2 gives about 0.0000027778.
                Resolution = 0.0002777777777777777777777778m / (decimal)Math.Pow(10, Precision);
            }
            else
            {
                Resolution = 0.0002777777777777777777777778m;
            }

            //ADD END SYMBOL
            if (VisibleFields == LatLongEditor.VisibleFieldsMode.Deg)
                AddField(new StaticField("°"));
            else if (VisibleFields == LatLongEditor.VisibleFieldsMode.DegMin)
                AddField(new StaticField("'"));
            else
                AddField(new StaticField("\""));


            // Update the contents of the control and all the fields
            UpdateFields();

            // we are now ready to layout fields
            if (OwnerEditor != null)
            {
                // Layout is recalculated before EndUpdate, so the editor leaves update mode with
                // the new fields already positioned.
                OwnerEditor.RecalcLayout();
                OwnerEditor.EndUpdate();
            }
        }

        public override char SignChar
        {
            get
            {
                // Zero counts as north.
                return (decimal)Value >= 0 ? 'N' : 'S';
            }
        }
        public override char[] SignChars
        {
            get
            {
                return _signs;
            }
        }
    }
}
