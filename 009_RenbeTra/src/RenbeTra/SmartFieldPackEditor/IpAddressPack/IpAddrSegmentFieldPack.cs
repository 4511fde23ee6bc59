using System;
using System.Windows.Forms;
using Licensing;

namespace RenbeTra.SmartFieldPackEditor.IpAddressPack
{
	/// <summary>
	/// Represents an internet IP v4 address field pack
	/// </summary>
	public class IpAddrSegmentFieldPack : FieldPack
	{
		/// <summary>
		/// Holds either null or a uint packed as four octets, most significant first; UpdateFields
		/// casts it straight to uint.
		/// </summary>
		private object mValue = null;

		/// <summary>
		/// Initializes a new instance of the <see cref="IpAddrSegmentFieldPack"/> class with default values
		/// </summary>
		public IpAddrSegmentFieldPack() : base()
		{
			PreviousValue = 0;
			Name = FieldPackName;
		}

		/// <summary>
		/// Name of the field pack
		/// </summary>
		public static readonly string FieldPackName = StringTable.ReadString(6255);

		/// <summary>
		/// Gets / sets <see cref="FieldPackEditor"/> that owns this <see cref="FieldPack"/>
		/// </summary>
		public override FieldPackEditor OwnerEditor
		{
            get
            {
                return base.OwnerEditor;
            }
            set
            {
                base.OwnerEditor = value;

                // The fields are rebuilt on every owner change, so field state is not kept across
                // owners.
                CreateFieldsPart();
            }
		}

		private void CreateFieldsPart()
		{
			// Bracketing the rebuild with BeginUpdate and EndUpdate keeps the editor from drawing
			// a half-built pack.
			if (OwnerEditor != null)
				OwnerEditor.BeginUpdate();

			ClearFields();

			// The number passed to each segment selects its octet, 1 being the most significant;
			// UpdateFields and ComputeAndSetValueFromField find segments by name.
			AddField(new IpSegmentField(1));
			AddField(new StaticField(StringTable.ReadString(203)));
			AddField(new IpSegmentField(2));
			AddField(new StaticField(StringTable.ReadString(203)));
			AddField(new IpSegmentField(3));
			AddField(new StaticField(StringTable.ReadString(203)));
			AddField(new IpSegmentField(4));

			UpdateFields();

			if (OwnerEditor != null)
				OwnerEditor.EndUpdate();
		}

		/// <summary>
		/// Updates fields when value of FieldPack changes
		/// </summary>
		protected override void UpdateFields()
		{
			BeginUpdateFields();

			// When null, the segments keep whatever they showed before.
			if (!IsNull)
			{
				uint ipaddr = (uint)mValue;

				foreach (Field f in this)
				{
					if (f.Name == IpSegmentField.FieldNamePrefix + StringTable.ReadString(6243))
					{
						int val = (int)((ipaddr & 0xFF000000) >> 24);
						// Out-of-range octets are skipped rather than clamped, leaving the old
						// segment value.
						if ((val >= ((NumericField)f).MinValue) && (val <= ((NumericField)f).MaxValue))
							f.Value = val;
					}
					else
					if (f.Name == IpSegmentField.FieldNamePrefix + StringTable.ReadString(6246))
					{
						// Casting to int before masking is fine here, because the sign bit lies
						// outside the mask.
						int val = ((int)ipaddr & 0x00FF0000) >> 16;
						if ((val >= ((NumericField)f).MinValue) && (val <= ((NumericField)f).MaxValue))
							f.Value = val;
					}
					else
					if (f.Name == IpSegmentField.FieldNamePrefix + StringTable.ReadString(6249))
					{
						int val = ((int)ipaddr & 0x0000FF00) >> 8;
						if ((val >= ((NumericField)f).MinValue) && (val <= ((NumericField)f).MaxValue))
							f.Value = val;
					}
					else
					if (f.Name == IpSegmentField.FieldNamePrefix + StringTable.ReadString(6252))
					{
						int val = (int)ipaddr & 0x000000FF;
						if ((val >= ((NumericField)f).MinValue) && (val <= ((NumericField)f).MaxValue))
							f.Value = val;
					}
				}
			}

			EndUpdateFields();
		}

		/// <summary>
		/// Gets / sets the value of the <see cref="FieldPack"/>
		/// </summary>
		public override object Value
		{
			get
			{
				return mValue;
			}
			set
			{
                BeginValueSet();

				// Setting an equal value does nothing, so no update is made and no change is
				// reported.
				if (((mValue == null) && (value != null)) || ((mValue != null) && (!mValue.Equals(value))))
				{
					object old = mValue;

					// Only int and uint are accepted; a negative int makes Convert.ToUInt32 throw,
					// and any other type clears the pack.
					if ((value != null) && (value != System.DBNull.Value) && ((value.GetType() == typeof(int)) || (value.GetType() == typeof(uint))))
					{
						mValue = System.Convert.ToUInt32(value);
						IsNull = false;
					}
					else
					{
						ResetEmptyFieldPack();
						mValue = null;
						IsNull = true;
					}

					// After a reset the fields are refreshed even though the value may already
					// have been null.
					if (IsNull || ((mValue != null) && (!mValue.Equals(old))))
						UpdateFields();

					// The base is told only when the stored value really changed, for example when
					// an int 5 replaces a uint 5.
					if (((mValue != null) && (!mValue.Equals(old))) || ((mValue == null) && (old != null)))
						base.Value = mValue;
				}

                EndValueSet();
			}
		}

        /// <summary>
        /// Resets the value of the field pack to 0
        /// </summary>
        public override void GoHome()
        {
			Value = 0;
		}

        /// <summary>
        /// Computes the new value of the field pack from value typed in a field
        /// </summary>
        /// <param name="editedField">The field that have been edited</param>
        /// <param name="value">The value entered</param>
        /// <returns>Returns false if the field pack has no value, returns true otherwise</returns>
        public override bool ComputeAndSetValueFromField(Field editedField, object value)
        {
			// An empty pack cannot be built from a single segment, so editing does nothing until a
			// value is set.
			if (Value == null)
				return false;

			uint ipaddr = 0;

			foreach (Field f in this)
			{
				if (f is NumericField)
				{
					int val = 0;

					// The edited field has not stored its new value yet, so the incoming value is
					// used in its place.
					if (f == editedField)
						val = (int)value;
					else
						val = (int)f.Value;

					// Each octet is shifted into place; 192,168,1,10 gives 0xC0A8010A. Shifting
					// 192 by 24 in int goes negative, but the cast back to uint keeps the bits.
					if (f.Name.Equals(IpSegmentField.FieldNamePrefix + StringTable.ReadString(6243)))
						ipaddr += (uint)(val << 24);
					else
					if (f.Name.Equals(IpSegmentField.FieldNamePrefix + StringTable.ReadString(6246)))
						ipaddr += (uint)(val << 16);
					else
					if (f.Name.Equals(IpSegmentField.FieldNamePrefix + StringTable.ReadString(6249)))
						ipaddr += (uint)(val << 8);
					else
					if (f.Name.Equals(IpSegmentField.FieldNamePrefix + StringTable.ReadString(6252)))
						ipaddr += (uint)val;
				}
			}

			Value = ipaddr;

			return true;
		}
	}
}
