/*
 * Edits a nullable TimeSpan through a TimeSpanFieldPack that holds the value, bounds, null text
 * and display format, with an optional checkbox field pack inserted before it. Most properties
 * forward to that pack. Value filters input: empty or null-text strings and DBNull become null,
 * out-of-range spans are ignored, and a reentrancy flag blocks nested assignments. In Nullify mode
 * the checkbox and value stay in step: unchecking clears the value, checking restores the pack's
 * previous value, and value changes update Checked. Pack events are relayed as ValueChanged,
 * CheckedChanged and DataBindingsUpdated.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel.Design;
using System.Drawing.Design;
using System.Drawing.Text;
using Licensing;

namespace RenbeTra.SmartFieldPackEditor.Duration
{
	[LicenseProvider(typeof(EditorLicenseProvider))]
	public class TimeSpanEditor : FieldPackEditor
	{
		public event EventHandler ValueChanged;
		public event EventHandler CheckedChanged;
		public event EventHandler DataBindingsUpdated;

		public enum TimeSpanEditorFormat
		{
			TimeSpanConverter,
			Custom
		};

		/// <summary>
		/// Created in the constructor. Most accessors dereference it without a null check; only the
		/// Value getter tolerates null.
		/// </summary>
		private TimeSpanFieldPack fpTimeSpan = null;
		/// <summary>
		/// Held true for the whole of a Value assignment, so Checked changes and pack events it
		/// triggers cannot start a nested assignment.
		/// </summary>
		private bool ignoreReentrancy = false;

		private TimeSpanEditorFormat format = TimeSpanEditorFormat.TimeSpanConverter;
		[Category("Appearance")]
		[DefaultValue(TimeSpanEditorFormat.TimeSpanConverter)]
		[RefreshProperties(RefreshProperties.All)]
		public TimeSpanEditorFormat Format
		{
			get
			{
				return format;
			}
			set
			{
				// TimeSpanConverter resets the pack to the fixed "d.h:m:s" layout. customFormat is
				// kept, so switching back to Custom restores it.
				if (format != value)
				{
					format = value;
					if (format == TimeSpanEditorFormat.Custom)
						fpTimeSpan.CustomFormat = customFormat;
					else
						fpTimeSpan.CustomFormat = "d.h:m:s";
				}
			}
		}

		private string customFormat = "d.h:m:s";
		[Category("Appearance")]
		[DefaultValue("d.h:m:s")]
		[RefreshProperties(RefreshProperties.All)]
		public virtual string CustomFormat
		{
			get
			{
				return customFormat;
			}
			set
			{
				// Null-aware inequality test. The pack's format changes only while Custom is
				// active; otherwise the string is just stored.
				if ((value != null && !value.Equals(customFormat))
					|| (value == null && customFormat != null))
				{
					customFormat = value;

					if (format == TimeSpanEditorFormat.Custom)
						fpTimeSpan.CustomFormat = customFormat;
				}
			}
		}

		[DefaultValue(false)]
		[Category("Behavior")]
		public bool ChangeValueAtFieldBounds
		{
			get
			{
				return fpTimeSpan.ChangeValueAtFieldBounds;
			}
			set
			{
				fpTimeSpan.ChangeValueAtFieldBounds = value;
			}
		}

		[DefaultValue(false)]
		[Category("Behavior")]
		public bool AcceptsDeleteKey
		{
			get
			{
				return fpTimeSpan.AcceptsDeleteKey;
			}
			set
			{
				fpTimeSpan.AcceptsDeleteKey = value;
			}
		}

		[DefaultValue(false)]
		[Category("Behavior")]
		public bool AcceptsBackSpaceKey
		{
			get
			{
				return fpTimeSpan.AcceptsBackSpaceKey;
			}
			set
			{
				fpTimeSpan.AcceptsBackSpaceKey = value;
			}
		}

		[Browsable(false)]
		public override bool ShowDropDown
		{
			get
			{
				return false;
			}
			set
			{
			}
		}

		private bool checked_ = true;
		[DefaultValue(true)]
		[Bindable(true)]
		[Category("Behavior")]
		public bool Checked
		{
			get
			{
				// When a checkbox pack exists, its field is the source of truth; checked_ is only
				// the fallback without one.
				FieldPack fp = GetFieldPack(CheckBoxFieldPack.FieldPackName);

				if (fp != null)
				{
					CheckboxField cbf = (CheckboxField)fp.GetField(CheckboxField.CheckboxFieldName);
					return cbf.Checked;
				}
			
				return checked_;
			}
			set
			{
				if (Checked != value)
				{
					checked_ = value;

					// In Nullify mode the value follows the box: checking restores the pack's
					// PreviousValue, and unchecking clears it.
					if (CheckBoxMode == CheckBoxModes.Nullify)
						if (checked_)
							Value = fpTimeSpan.PreviousValue;
						else
							Value = null;

					FieldPack fp = GetFieldPack(CheckBoxFieldPack.FieldPackName);
					
					if (fp != null)
					{
						CheckboxField cbf = (CheckboxField)fp.GetField(CheckboxField.CheckboxFieldName);
						cbf.Checked = value;
					}

					if (CheckedChanged != null)
						CheckedChanged(this, EventArgs.Empty);

					if (DataBindingsUpdated != null)
						DataBindingsUpdated(this, EventArgs.Empty);
				}
			}
		}

		private CheckBoxModes checkBoxMode = CheckBoxModes.Disable;
		[DefaultValue(CheckBoxModes.Disable)]
		[Category("Behavior")]
		public CheckBoxModes CheckBoxMode
		{
			get
			{
				return checkBoxMode;
			}
			set
			{
				if (checkBoxMode != value)
				{
					checkBoxMode = value;

					if (checkBoxMode == CheckBoxModes.Nullify)
					{
						if (Checked)
						{
							if (Value == null)
								Value = fpTimeSpan.PreviousValue;
						}
						else if (!Checked)
						{
							if (Value != null)
								Value = null;
						}
					}

					// Hiding and reshowing the checkbox rebuilds its pack, so the pack type
					// matches the new mode. The swap is wrapped in BeginUpdate/EndUpdate.
					if (ShowCheckBox)
					{
						BeginUpdate();
						ShowCheckBox = false;
						ShowCheckBox = true;
						EndUpdate();
					}
				}
			}
		}

		[DefaultValue(false)]
		[Category("Appearance")]
		public override bool ShowCheckBox
		{
			get
			{
				return base.ShowCheckBox;
			}
			set
			{
				if (ShowCheckBox != value)
				{
					// Handlers are unhooked before removal, so the discarded pack no longer calls
					// into this editor.
					if (!value)
					{
						CheckBoxFieldPack fpCheckBox = (CheckBoxFieldPack)GetFieldPack(CheckBoxFieldPack.FieldPackName);
						fpCheckBox.DataBindingsUpdated -= new EventHandler(fpCheckBox_DataBindingsUpdated);
						fpCheckBox.CheckedChanged -= new EventHandler(fpCheckBox_CheckedChanged);
					}

					if (value)
					{
						CheckBoxFieldPack cbfp;

						// Disable mode gets a DisablingCheckBoxFieldPack; every other mode gets a
						// plain CheckBoxFieldPack.
						if (checkBoxMode == CheckBoxModes.Disable)
							cbfp = new DisablingCheckBoxFieldPack();
						else
							cbfp = new CheckBoxFieldPack();

						cbfp.DataBindingsUpdated += new EventHandler(fpCheckBox_DataBindingsUpdated);
						cbfp.CheckedChanged += new EventHandler(fpCheckBox_CheckedChanged);

						// The checkbox goes at index 1 when ShowUpDown is on (ShowDropDown is
						// always false here), otherwise at 0. Removal uses the same index.
						InsertFieldPack(cbfp, (ShowDropDown || ShowUpDown ? 1 : 0));
					}
					else
					{
						RemoveFieldPack((ShowDropDown || ShowUpDown ? 1 : 0));
					}

					base.ShowCheckBox = value;

					// A freshly inserted checkbox has its own state, so the stored checked_ is
					// pushed into it when the two differ.
					if (checked_ != Checked)
						Checked = checked_;
				}
			}
		}

		[Browsable(false)]
		[DefaultValue(true)]
		[Category("Appearance")]
		public bool FixedWidth
		{
			get
			{
				return false;
			}
			set
			{
			}
		}

		[DefaultValue("")]
		[Category("Appearance")]
		public string NullString
		{
			get
			{
				return fpTimeSpan.NullString;
			}
			set
			{
				fpTimeSpan.NullString = value;
			}
		}

		[Category("Data")]
		[RefreshProperties(RefreshProperties.All)]
		[TypeConverter(typeof(SfpeTimeSpanConverter))]
		public object Value
		{
			get
			{
				if (fpTimeSpan == null)
					return null;

				return fpTimeSpan.Value;
			}
			set
			{
				if (ignoreReentrancy)
					return;

				ignoreReentrancy = true;

				try
				{
					object newValue = value;

					// Example: with NullString "--", assigning "--" or "" clears the value instead
					// of trying to parse it.
					if (value is string)
						if (fpTimeSpan.NullString.Equals(value)
							|| (value as string).Length == 0)
						{
							newValue = null;
						}

					if (value == DBNull.Value)
						newValue = null;

					// Only null or a TimeSpan within [MinDuration, MaxDuration] is accepted;
					// anything else is silently dropped. For example, with MaxDuration 1:00:00,
					// assigning 2:00:00 leaves the value unchanged.
					if ((newValue is TimeSpan && (TimeSpan)newValue >= MinDuration && (TimeSpan)newValue <= MaxDuration)
					||  newValue == null || newValue == DBNull.Value)
					{
						// This compares object references, so only null against null is reliably
						// skipped; a boxed TimeSpan counts as new.
						if (newValue != Value)
						{
							// Checked is adjusted before the pack changes. ignoreReentrancy stops
							// the Checked setter's own Value assignment from running.
							if (CheckBoxMode == CheckBoxModes.Nullify)
							{
								if (newValue == null)
								{
									if (Checked)
									{
										Checked = false;
									}
								}
								else
								{
									if (!Checked)
									{
										Checked = true;
									}
								}
							}

							bool previousWasNull = fpTimeSpan.IsNull;

							fpTimeSpan.Value = newValue;

							// On a switch between null and non-null, selection moves back to the
							// first editable field.
							if (!previousWasNull && fpTimeSpan.IsNull || previousWasNull && !fpTimeSpan.IsNull)
								SelectFirstEditableField();
						}
					}
				}
				finally
				{
					ignoreReentrancy = false;
				}
			}
		}

		[Category("Data")]
		[RefreshProperties(RefreshProperties.All)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public override string Text
		{
			get
			{
				return GetText();
			}
			set
			{
				// Any exception from parsing or assigning is swallowed, so bad text leaves the
				// current value as it was.
				try
				{ 
					if (value == null || value.Length == 0 || value.Equals(NullString))
						Value = null;
					else
						Value = fpTimeSpan.Parse(value);
				}
				catch (Exception)
				{
				}
			}
		}

		[Category("Data")]
		[TypeConverter(typeof(SfpeTimeSpanConverter))]
		public TimeSpan MinDuration
		{
			get
			{
				return (TimeSpan)fpTimeSpan.MinValue;
			}
			set
			{
				// MinValue is tested for null first, which avoids the getter's cast while no
				// minimum is set. A current value below the new minimum is raised to it.
				if (fpTimeSpan.MinValue == null || value != MinDuration)
				{
					fpTimeSpan.MinValue = value;

					if (Value != null && (TimeSpan)Value < MinDuration)
						Value = MinDuration;

					RecalcLayout();
				}
			}
		}

		[Category("Data")]
		[TypeConverter(typeof(SfpeTimeSpanConverter))]
		public TimeSpan MaxDuration
		{
			get
			{
				return (TimeSpan)fpTimeSpan.MaxValue;
			}
			set
			{
				// Zero means no upper limit and is replaced by TimeSpan.MaxValue. A current value
				// above the new maximum is lowered to it, then the pack's fields are rebuilt.
				if (value == TimeSpan.Zero)
					value = TimeSpan.MaxValue;

				if (fpTimeSpan.MaxValue == null || value != MaxDuration)
				{
					fpTimeSpan.MaxValue = value;

					if (Value != null && (TimeSpan)Value > MaxDuration)
						Value = MaxDuration;

                    fpTimeSpan.RecreateFields();

					RecalcLayout();
				}
			}
		}

		public TimeSpanEditor() : base()
		{
			// The pack must exist before the bounds are set, because their setters dereference it.
			// Value is seeded directly on the pack and handlers are attached last, so setup raises
			// no ValueChanged through this editor.
			fpTimeSpan = new TimeSpanFieldPack(CustomFormat);
            AddFieldPack(fpTimeSpan);
			fpTimeSpan.FieldSeparatorWidth = 0;
			MinDuration = TimeSpan.Zero;
            MaxDuration = TimeSpan.MaxValue;
			fpTimeSpan.Value = TimeSpan.Zero;

			fpTimeSpan.ValueChanged += new EventHandler(fpTimeSpan_ValueChanged);
			fpTimeSpan.CustomFormatChanged += new EventHandler(fpTimeSpan_CustomFormatChanged);
		}

		protected virtual void OnValueChanged(FieldPack fieldPack, EventArgs eventargs)
		{
			if (ValueChanged != null)
				ValueChanged(fieldPack, eventargs);
		}

		void fpTimeSpan_ValueChanged(object sender, EventArgs e)
		{
			// The checkbox handler is detached while Checked is synced to nullness, so the change
			// is not echoed back as a Value assignment.
			if (CheckBoxMode == CheckBoxModes.Nullify)
			{
				CheckBoxFieldPack fp = (CheckBoxFieldPack)GetFieldPack(CheckBoxFieldPack.FieldPackName);
				if (fp != null)
					fp.CheckedChanged -= new EventHandler(fpCheckBox_CheckedChanged);
				Checked = !fpTimeSpan.IsNull;
				if (fp != null)
					fp.CheckedChanged += new EventHandler(fpCheckBox_CheckedChanged);
			}

			OnValueChanged((FieldPack)sender, e);
		}

		void fpTimeSpan_CustomFormatChanged(object sender, EventArgs e)
		{
			// A new format changes the field layout, so fields are repositioned, selection is
			// reset and the horizontal offset is recomputed.
			using (Graphics gr = CreateGraphics())
				RepositionFields(gr);

			SelectFirstEditableField();

			CalculateHorizontalOffset();
		}

		protected virtual void OnDataBindingsUpdated(FieldPack fieldPack, EventArgs eventargs)
		{
			if (DataBindingsUpdated != null)
				DataBindingsUpdated(fieldPack, eventargs);
		}

		void fpCheckBox_DataBindingsUpdated(object sender, EventArgs e)
		{
			OnDataBindingsUpdated((FieldPack)sender, e);
		}

		void fpCheckBox_CheckedChanged(object sender, EventArgs e)
		{
			// Reads the pack's own Value, then applies the same Nullify rule as the Checked
			// setter.
			checked_ = (bool)((CheckBoxFieldPack)sender).Value;

			if (CheckBoxMode == CheckBoxModes.Nullify)
				if (checked_)
					Value = fpTimeSpan.PreviousValue;
				else
					Value = null;

			if (CheckedChanged != null)
				CheckedChanged(sender, EventArgs.Empty);
        }

		public override string GetText()
		{
			// A null value reads as empty text, not the null string shown in the fields.
			if (Value == null)
				return "";

			return base.GetText();
		}

        private bool ShouldSerializeValue()
        {
            // Zero is the value the constructor starts with, so it is left out of designer
            // serialization.
            return !TimeSpan.Zero.Equals(Value);
        }
	}
}
