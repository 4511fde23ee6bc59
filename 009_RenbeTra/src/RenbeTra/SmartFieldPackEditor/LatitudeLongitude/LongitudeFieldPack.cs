using System;
using System.Windows.Forms;

namespace RenbeTra.SmartFieldPackEditor.LatitudeLongitude
{
	/// <summary>
	/// Provide a FieldPack to represent a Longitude value like : E 180.1 ° 
	/// Valid values are from -180° to 180°.
    /// Three visibility modes are availables : Deg, Deg and Min, Deg Min and Sec
    /// A precision number can be specified to add decimals to the last visible field
	/// </summary>
	public class LongitudeFieldPack : LatLongFieldPack
	{
		public LongitudeFieldPack(LatLongEditor.VisibleFieldsMode visibleFields, int precision)
            : base(visibleFields, precision)
		{
            Name = FieldPackName;
		}

		/// <summary>
		/// The static fieldpack name
		/// </summary>
		public static readonly string FieldPackName = "Longitude";

        protected override void RecreateFields()
        {
            if (OwnerEditor != null)
                OwnerEditor.BeginUpdate();

            // Fields are rebuilt from scratch whenever the mode or precision changes;
            // Begin/EndUpdate bracket it so the editor redraws once.
            ClearFields();

            // [-180, +180]
            MinValue = -180.0M;
            MaxValue = 180.0M;

            AddField(new LatLongSignField());
            // The degree field is capped at 180, against 90 for latitude.
            AddField(new LatLongDegreeField(180));

            if (VisibleFields != LatLongEditor.VisibleFieldsMode.Deg)
            {
                AddField(new StaticField("°"));
                AddField(new LatLongMinuteField());

                if (VisibleFields == LatLongEditor.VisibleFieldsMode.DegMinSec)
                {
                    AddField(new StaticField("'"));
                    AddField(new LatLongSecondField());
                }
            }
            // Decimals always attach to the last visible field, whichever mode is active.
            if (Precision > 0)                
            {
                AddField(new StaticField("."));
                AddField(new LatLongPrecisionField(Precision));

                // Resolution in Degree
                Resolution = 0.0002777777777777777777777778M / (decimal)Math.Pow(10, Precision);
            }
            else
            {
                // Resolution in Degree
                Resolution = 0.0002777777777777777777777778M;
            }

            // The closing unit symbol follows the decimals, e.g. "E 12°30.5'" in DegMin mode with
            // precision 1.
            if (VisibleFields == LatLongEditor.VisibleFieldsMode.Deg)
                AddField(new StaticField("°"));
            else if (VisibleFields == LatLongEditor.VisibleFieldsMode.DegMin)
                AddField(new StaticField("'"));
            else
                AddField(new StaticField("''"));

            UpdateFields();

            if (OwnerEditor != null)	
            {
                // Layout is recalculated before EndUpdate so the new field count is measured
                // before the redraw.
                OwnerEditor.RecalcLayout();
                OwnerEditor.EndUpdate();
            }
        }

        static char[] _signChars = new char[] { 'E', 'W' };

        public override char SignChar
        {
            get 
            {
                // Zero counts as east.
                if ((decimal)Value >= 0)
                    return 'E';
                else
                    return 'W';
            }
        }

        public override char[] SignChars
        {
            get { return _signChars; }
        }
    }
}
