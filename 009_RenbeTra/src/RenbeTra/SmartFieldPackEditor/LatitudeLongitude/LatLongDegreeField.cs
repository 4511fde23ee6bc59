/*
 * Whole-degree part of a latitude or longitude pack. The fraction below the degree is read from
 * the owner pack's value, and a fraction smaller than the pack's Resolution counts as zero. With a
 * zero fraction the degree may reach MaxValue; otherwise it may reach only MaxValue minus one, so
 * degrees plus fraction stay within the limit. Changes are written back through
 * ComputeAndSetValueFromField.
 */
using System;

using RenbeTra.SmartFieldPackEditor;

namespace RenbeTra.SmartFieldPackEditor.LatitudeLongitude
{
	public class LatLongDegreeField:NumericField
	{
		public static readonly string FieldName=Resource.GetString("LatLongDegreeField_FieldName");

		/// <summary>Degrees from 0 to maxDegrees (90 for a latitude, 180 for a longitude).</summary>
		public LatLongDegreeField(int maxDegrees)
			: base(FieldName, maxDegrees.ToString().Length, 0, maxDegrees)
		{
		}

		protected decimal FloatingValue
		{
			get
			{
				// Requires the pack's value to be a boxed decimal. The integral part is truncated
				// toward zero and signs are dropped, so -12.75 gives 0.75.
				decimal floatValue=(decimal)OwnerFieldPack.Value;
				
				decimal integralPart=System.Convert.ToDecimal((int)floatValue);
				decimal fractionalPart=System.Math.Abs(floatValue)-System.Math.Abs(integralPart);
                    
				if (fractionalPart < ((LatLongFieldPack)OwnerFieldPack).Resolution)
				{
					// A zero with one decimal place; decimal equality is numeric, so later
					// comparisons with it test for zero.
					fractionalPart=new decimal(0,0,0,false,1);
				}
				return fractionalPart;
			}
		}

		// specific methods
		public override string Text
		{
			get
			{
				if ((EditionInProgress) || (!OwnerFieldPack.FixedWidth))
				{
					return base.Text;
				}
				else
				{
					string format=new string('0',this.MaxChars);
					format=Resource.GetString("LatLongDegree_0BeforeBegin") + format + Resource.GetString("LatLongDegree_0BeforeEnd");
					return string.Format(format,Value);
				}
			
			}
		}

		public override void Increment()
		{
			decimal floatValue=(decimal)OwnerFieldPack.Value;
			int newValue=this.ValueCurrentlyInEdition;
			decimal fractionalPart=FloatingValue;
			newValue++;
			if (newValue >= this.MaxValue)
			{
				// With MaxValue 90 and a zero fraction, 89 steps to 90 and 90 wraps to 0; with a
				// fraction of 0.5, 89 wraps straight to 0.
				if ((fractionalPart!=new decimal(0,0,0,false,1)) || (newValue > this.MaxValue))
				{
					newValue=0;
				}
			}
			this.OwnerFieldPack.ComputeAndSetValueFromField(this,newValue);
		}

		public override void Decrement()
		{
			decimal floatValue=(decimal)OwnerFieldPack.Value;
			// Starts from the pack's stored value, not the value in edition, with its sign
			// dropped.
			int newValue=(int)System.Math.Abs(floatValue);
			decimal fractionalPart=FloatingValue;
			
			newValue--;
			if (newValue==-1)
			{
				if (fractionalPart!=new decimal(0,0,0,false,1))
				{
					newValue=this.MaxValue-1;
				}
				else
				{
					newValue=this.MaxValue;
				}
			}
			bool res=this.OwnerFieldPack.ComputeAndSetValueFromField(this,newValue);
		}
		
		public override void GoEnd()
		{
			decimal floatValue=(decimal)OwnerFieldPack.Value;
			decimal fractionalPart=FloatingValue;
			
			int newValue;
			if (fractionalPart==new decimal(0,0,0,false,1))
			{
				newValue=this.MaxValue;
			}
			else
			{
				newValue=this.MaxValue-1;
			}
			bool res=this.OwnerFieldPack.ComputeAndSetValueFromField(this,newValue);
		}
		
		protected override void CommitChanges()
		{
			decimal fractionalPart=FloatingValue;
			int newValue=ValueCurrentlyInEdition;
			int maxDegrees;
			if (fractionalPart==new decimal(0,0,0,false,1))
			{
				maxDegrees=this.MaxValue;
			}
			else
			{
				maxDegrees=this.MaxValue-1;
			}
			if (newValue>maxDegrees)
			{
				newValue=maxDegrees;
			}
			bool res=this.OwnerFieldPack.ComputeAndSetValueFromField(this,newValue);
			base.CommitChanges();
		}
	}
}
