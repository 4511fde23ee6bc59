using System;

namespace RenbeTra.SmartFieldPackEditor.LatitudeLongitude
{
	/// <summary>
	/// Base of the latitude and longitude packs. The value is a decimal number of degrees
	/// (negative to the south or west), shown as sign, degrees, and minutes and seconds as
	/// VisibleFields asks, the last of them with Precision decimals.
	/// </summary>
	public abstract class LatLongFieldPack : FieldPack
	{
		private LatLongEditor.VisibleFieldsMode visibleFields;
		private int precision;
		private decimal resolution;
		private object mValue = 0m;

		protected LatLongFieldPack(LatLongEditor.VisibleFieldsMode visibleFields, int precision)
		{
			this.visibleFields = visibleFields;
			this.precision = precision;
			PreviousValue = 0m;
			IsNull = false;
		}

		public LatLongEditor.VisibleFieldsMode VisibleFields
		{
			get { return visibleFields; }
			set
			{
				visibleFields = value;
				RecreateFields();
			}
		}

		public int Precision
		{
			get { return precision; }
			set
			{
				precision = value;
				RecreateFields();
			}
		}

		/// <summary>Smallest step of the value in degrees.</summary>
		public decimal Resolution
		{
			get { return resolution; }
			set { resolution = value; }
		}

		public abstract char SignChar { get; }
		public abstract char[] SignChars { get; }

		protected abstract void RecreateFields();

		public override FieldPackEditor OwnerEditor
		{
			get { return base.OwnerEditor; }
			set
			{
				base.OwnerEditor = value;
				RecreateFields();
			}
		}

		public override object Value
		{
			get { return mValue; }
			set
			{
				BeginValueSet();
				object newValue = null;
				if (value != null && value != DBNull.Value)
				{
					decimal d = Convert.ToDecimal(value);
					if (MinValue is decimal && d < (decimal)MinValue)
						d = (decimal)MinValue;
					if (MaxValue is decimal && d > (decimal)MaxValue)
						d = (decimal)MaxValue;
					newValue = d;
				}
				if ((newValue == null) != (mValue == null) || (newValue != null && !newValue.Equals(mValue)))
				{
					if (newValue == null)
					{
						ResetEmptyFieldPack();
						IsNull = true;
					}
					else
						IsNull = false;
					mValue = newValue;
					UpdateFields();
					base.Value = mValue;
				}
				EndValueSet();
			}
		}

		/// <summary>Number of units of the last visible field in one degree.</summary>
		private decimal UnitsPerDegree
		{
			get
			{
				decimal units = (decimal)Math.Pow(10, precision);
				if (visibleFields == LatLongEditor.VisibleFieldsMode.DegMin)
					units *= 60;
				else if (visibleFields == LatLongEditor.VisibleFieldsMode.DegMinSec)
					units *= 3600;
				return units;
			}
		}

		protected override void UpdateFields()
		{
			BeginUpdateFields();
			if (!IsNull)
			{
				decimal value = (decimal)mValue;
				long units = (long)Math.Round(Math.Abs(value) * UnitsPerDegree);
				long fraction = (long)Math.Pow(10, precision);
				int precisionPart = (int)(units % fraction);
				units /= fraction;
				int seconds = 0, minutes = 0;
				if (visibleFields == LatLongEditor.VisibleFieldsMode.DegMinSec)
				{
					seconds = (int)(units % 60);
					units /= 60;
				}
				if (visibleFields != LatLongEditor.VisibleFieldsMode.Deg)
				{
					minutes = (int)(units % 60);
					units /= 60;
				}
				foreach (Field f in this)
				{
					if (f is LatLongSignField)
						f.Value = value;
					else if (f is LatLongDegreeField)
						f.Value = (int)units;
					else if (f is LatLongMinuteField)
						f.Value = minutes;
					else if (f is LatLongSecondField)
						f.Value = seconds;
					else if (f is LatLongPrecisionField)
						f.Value = precisionPart;
				}
			}
			EndUpdateFields();
		}

		public override bool ComputeAndSetValueFromField(Field editedField, object value)
		{
			if (Value == null)
				return false;

			decimal newValue;
			if (editedField is LatLongSignField)
				newValue = (decimal)value;
			else
			{
				decimal total = 0;
				foreach (Field f in this)
				{
					if (!(f is NumericField))
						continue;
					int v = (f == editedField) ? (int)value : (int)f.Value;
					if (f is LatLongDegreeField)
						total += v;
					else if (f is LatLongMinuteField)
						total += v / 60m;
					else if (f is LatLongSecondField)
						total += v / 3600m;
					else if (f is LatLongPrecisionField)
						total += v / UnitsPerDegree;
				}
				newValue = (decimal)Value < 0 ? -total : total;
			}
			Value = newValue;
			return true;
		}

		public override void GoHome()
		{
			Value = 0m;
		}
	}
}
