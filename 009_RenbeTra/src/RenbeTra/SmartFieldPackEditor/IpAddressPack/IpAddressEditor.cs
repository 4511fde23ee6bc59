using System;
using System.ComponentModel;
using System.Text.RegularExpressions;
using System.ComponentModel.Design;

namespace RenbeTra.SmartFieldPackEditor.IpAddressPack
{
	/// <summary>
	/// Field-pack editor control for IP address edition.
	/// </summary>
	[LicenseProvider(typeof(Licensing.EditorLicenseProvider))]
	public class IpAddressEditor : FieldPackEditor
	{
		#region Private members.

		private IpAddrSegmentFieldPack	m_segmentField;
		private bool					m_editingValue			= false;
		private bool					m_editingValueByValue	= false;
		private bool					m_editingTextValue		= false;
		private EventHandler			m_valueChanged;
		private string					m_nullString			= "";

		#endregion Private members.

		/// <summary>
		/// Creates a new instance of an IP address editor.
		/// </summary>
		public IpAddressEditor()
		{
			m_segmentField = new IpAddrSegmentFieldPack();
			
			AddFieldPack(m_segmentField);
			m_segmentField.ValueChanged += new EventHandler(OnValueChanged);

			// Starts non-null at 0, so GetAddress has a number to unbox right after construction.
			Value = 0;
		}

		#region Public properties.

		/// <summary>
		/// Gets or sets whether the field have the same width, based on the largest field.
		/// </summary>
		[Category("Appearance")]
		[DefaultValue(true)]
		public bool FixedWidth
		{
			get	{ return m_segmentField.FixedWidth; }
			set	{ m_segmentField.FixedWidth = value; }
		}

		/// <summary>
		/// Gets or sets the string that will be displayed when the field contains no value.
		/// </summary>
		[Category("Appearance")]
		[DefaultValue("")]
		public string NullString
		{
			get	{ return m_nullString; }
			
			set
			{
				m_nullString			= value;
				m_segmentField.NullString	= m_nullString;
			}
		}

		/// <summary>
		/// Gets or sets whether to accept the delete key or not.
		/// </summary>
		[Category("Behavior")]
		[DefaultValue(false)]
		public bool AcceptsDeleteKey
		{
			get	{ return m_segmentField.AcceptsDeleteKey; }
			set	{ m_segmentField.AcceptsDeleteKey = value; }
		}

		/// <summary>
		/// Gets or sets whether to accept the backspace key or not.
		/// </summary>
		[Category("Behavior")]
		[DefaultValue(false)]
		public bool AcceptsBackSpaceKey
		{
			get	{ return m_segmentField.AcceptsBackSpaceKey; }
			set	{ m_segmentField.AcceptsBackSpaceKey = value; }
		}

		/// <summary>
		/// Gets or sets the current value of this control.
		/// </summary>
		[Category("Data")]
		[TypeConverter(typeof(RenbeTra.SmartFieldPackEditor.IpAddress.IpAddressValueConverter))]
		[RefreshProperties(RefreshProperties.All)]
		public object Value
		{
			get	{ return m_segmentField.Value; }

			set
			{
				// Re-entry guard: setting the segment field raises ValueChanged, whose handler
				// writes Text, which in turn assigns Value again; without this flag the calls
				// would recurse.
				if(m_editingValue)
					return;

				m_editingValue = true;

				try
				{
					object		result;

					if(value != null && value is string)
					{
						// Text equal to NullString, or an empty string, is treated the same as no
						// value, so the null text shown in the control round-trips back to null.
						if(m_segmentField.NullString.Equals(value) ||
							(((string)value).Length == 0))
						{
							value = null;
						}
					}

					if(value == null || value == System.DBNull.Value)
						result = null;
					else
						result = value;
					
					// The field is only written when nullness or the value actually differs, so
					// assigning the current value raises no ValueChanged and does not move the
					// selection.
					if((result == null && !m_segmentField.IsNull) ||
						(result != null && m_segmentField.IsNull) ||
						(result != null && !result.Equals(m_segmentField.Value)))
					{
						bool	wasNull;

						wasNull	= m_segmentField.IsNull;
						m_segmentField.Value = result;

						// Moving between null and non-null changes which fields are editable, so
						// selection is reset to the first editable field only on that transition.
						if(wasNull != m_segmentField.IsNull)
							SelectFirstEditableField();
					}
				}
				finally
				{
					m_editingValue = false;
				}
			}
		}

		#endregion Public properties.

		/// <summary>
		/// Only Value is persisted by the designer; Text is derived from it.
		/// </summary>
		private bool ShouldSerializeText()
		{
			return false;
		}

		private bool ShouldSerializeValue()
		{
			// Value is serialized only after Text was set from outside a Value assignment.
			return m_editingValueByValue;
		}

		#region Public methods.

		/// <summary>
		/// Sets the range for a field.
		/// </summary>
		/// <param name="fieldNumber">
		/// Field to modify. Valid value between 0 and 3.
		/// </param>
		/// <param name="minValue">
		/// Minimum value allowed.
		/// </param>
		/// <param name="maxValue">
		/// Maximum value allowed.
		/// </param>
		[CLSCompliant(false)]
		public void SetFieldRange(int fieldNumber, uint minValue, uint maxValue)
		{
			NumericField	field;

			// Field names are the prefix plus a 1-based index, so fieldNumber 0 maps to the field
			// named with suffix 1.
			field = (NumericField)m_segmentField.GetField(string.Concat(Licensing.IpSegmentField.FieldNamePrefix, fieldNumber + 1));
			UInt32 value = Convert.ToUInt32(field.Value);

			// The range is applied only when the field's current value already lies inside it;
			// otherwise the call leaves the old range unchanged. Both bounds are cast to int, so
			// values above int.MaxValue wrap negative.
			if(value >= minValue && value <= maxValue)
			{
				field.MinValue = (int)minValue;
				field.MaxValue = (int)maxValue;
			}
		}
		
		/// <summary>
		/// Sets the value using its segment parts.
		/// </summary>
		/// <param name="field0">
		/// First segment. Valid value between 0 and 255.
		/// </param>
		/// <param name="field1">
		/// Second segment. Valid value between 0 and 255.
		/// </param>
		/// <param name="field2">
		/// Third segment. Valid value between 0 and 255.
		/// </param>
		/// <param name="field3">
		/// Fourth segment. Valid value between 0 and 255.
		/// </param>
		public void SetAddress(byte field0, byte field1, byte field2, byte field3)
		{
			UInt32	value = 0;

			// Network order: the first segment is the high byte. 192,168,1,10 gives 0xC0A8010A
			// (3232235786).
			value += ((UInt32)field0) << 24;
			value += ((UInt32)field1) << 16;
			value += ((UInt32)field2) << 8;
			value += ((UInt32)field3);
			
			SetAddress(value);
		}

		/// <summary>
		/// Sets the value using its 32 bits value.
		/// </summary>
		/// <param name="value">
		/// Value of the IP address. Valid range are simply 0 to UInt32.MaxValue.
		/// </param>
		[CLSCompliant(false)]
		public void SetAddress(UInt32 value)
		{
			Value = value;
		}

		/// <summary>
		/// Gets an IP address value. No controls are done over the value,
		/// it is simply the value encoding in a 32 bits value.
		/// </summary>
		/// <returns>
		/// The value.
		/// </returns>
		[CLSCompliant(false)]
		public UInt32 GetAddress()
		{
			// Unboxes Value as uint; throws when the control holds null or a boxed type other than
			// uint.
			return (uint)Value;
		}

		/// <summary>
		/// Gets the current value represented by its segment components.
		/// </summary>
		/// <param name="field0">
		/// First segment.
		/// </param>
		/// <param name="field1">
		/// Second segment.
		/// </param>
		/// <param name="field2">
		/// Third segment.
		/// </param>
		/// <param name="field3">
		/// Fourth segment.
		/// </param>
		public void GetAddress(out byte field0, out byte field1,
								out byte field2, out byte field3)
		{
			UInt32	value = GetAddress();

			// Inverse of the packing in SetAddress: 0xC0A8010A splits back into 192, 168, 1, 10.
			field0 = (byte)((value & 0xFF000000) >> 24);
			field1 = (byte)((value & 0x00FF0000) >> 16);
			field2 = (byte)((value & 0x0000FF00) >> 8);
			field3 = (byte)(value  & 0x000000FF);
		}

		/// <summary>
		/// Clears the value in the control.
		/// </summary>
		/// <remarks>
		/// Not yet supported.
		/// </remarks>
		public void ClearAddress()
		{
			throw new NotSupportedException();
		}

		/// <summary>
		/// Occurs when the segment fields contains valid data to be translated into
		/// an IP value.
		/// </summary>
		public event EventHandler ValueChanged
		{
			add		{ m_valueChanged += value; }
			remove	{ m_valueChanged -= value; }
		}

		#endregion Public methods.

		#region Protected methods.

		/// <summary>
		/// Object represented in string.
		/// </summary>
		public override string GetText()
		{
			if(Value == null)
				return "";

			return base.GetText();
		}

		/// <summary>
		/// Called when the value has changed.
		/// </summary>
		/// <param name="fieldPack">
		/// Sender down in the control's hierarchy.
		/// </param>
		/// <param name="eventargs">
		/// Event.
		/// </param>
		protected virtual void OnValueChanged(FieldPack fieldPack, EventArgs eventargs)
		{
			// Text is refreshed before subscribers run, so handlers reading Text see the new
			// address.
			base.Text = GetText();

			if(m_valueChanged != null)
				m_valueChanged(fieldPack, eventargs);
		}

		#endregion Protected methods.

		#region Private methods.

		private void OnValueChanged(object sender, EventArgs e)
		{
			OnValueChanged((FieldPack)sender, e);
		}

		#endregion Private methods.

		#region Hide properties.

		/// <summary>
		/// Gets or sets the current text of this control.
		/// </summary>
		[Category("Data")]
		[RefreshProperties(RefreshProperties.All)]
		public override string Text
		{
			get	{ return base.Text; }
			
			set
			{
				// Guard against recursion, since assigning Value raises ValueChanged, which writes
				// base.Text.
				if(m_editingTextValue)
					return;

				m_editingTextValue = true;

				try
				{
				if(value == null)
					value = string.Empty;

				// Empty or null text clears the value and keeps the raw text, then still falls
				// through to the pattern match below, which fails and sets null again.
				if(value.Length == 0 || value.Equals(NullString))
				{
					Value = null;

					// Just a text input, set the property directly
					// because the the current text might not conform
					// to IP address format.
					base.Text = value;

					if(!m_editingValue)
						m_editingValueByValue = true;
				}

				string realIp = "([0-9]{1,3}).([0-9]{1,3}).([0-9]{1,3}).([0-9]+)";
				Regex reIp = new Regex(realIp);
				MatchCollection matchCollectionIp = reIp.Matches(value);
				// Only a single match is accepted; text containing two addresses, or none, clears
				// the value.
				if (matchCollectionIp.Count == 1)
				{
					UInt32		ipv4;

					ipv4 = 0;
					ipv4 += (UInt32)Convert.ToByte(matchCollectionIp[0].Groups[1].Value) << 24;
					ipv4 += (UInt32)Convert.ToByte(matchCollectionIp[0].Groups[2].Value) << 16;
					ipv4 += (UInt32)Convert.ToByte(matchCollectionIp[0].Groups[3].Value) << 8;
					ipv4 += (UInt32)Convert.ToByte(matchCollectionIp[0].Groups[4].Value);

					Value = ipv4;

					// The caller's text is kept as typed rather than the text rebuilt from the
					// parsed number.
					base.Text = value;
				}
				else
				{
					Value = null;
				}

				if(!m_editingValue)
					m_editingValueByValue = true;
				}
				finally
				{
					m_editingTextValue = false;
				}
			}
		}

		#endregion Hide properties.
	}
}
