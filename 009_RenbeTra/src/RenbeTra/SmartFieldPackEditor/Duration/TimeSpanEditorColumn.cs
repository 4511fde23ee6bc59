/*
 * A DataGridView column whose cells are TimeSpanEditorCell instances and which holds the
 * duration-editing settings those cells read when they edit and format. The properties only store
 * values, except that MaxDuration maps zero to no limit. The designer attributes group the
 * properties and give their defaults. Clone copies every setting, so a duplicated column behaves
 * the same.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace RenbeTra.SmartFieldPackEditor.Duration
{
	public class TimeSpanEditorColumn : DataGridViewColumn
	{
		public TimeSpanEditorColumn()
			: base(new TimeSpanEditorCell())
		{
		}
		public override object Clone()
		{
			// The base clone does not carry these custom settings, so each one is copied
			// explicitly.
			TimeSpanEditorColumn c = (TimeSpanEditorColumn)base.Clone();
			c.ShowUpDown = ShowUpDown;
			c.ShowCheckBox = ShowCheckBox;
			c.MinDuration = MinDuration;
			c.MaxDuration = MaxDuration;
            c.ChangeValueAtFieldBounds = ChangeValueAtFieldBounds;
            c.AcceptsDeleteKey = AcceptsDeleteKey;
            c.AcceptsBackSpaceKey = AcceptsBackSpaceKey;
			return c;
		}

		public override System.Windows.Forms.DataGridViewCell CellTemplate
		{
			get
			{
				return base.CellTemplate;
			}
			set
			{
				// Accepts null or a cell whose runtime type is TimeSpanEditorCell or one of its
				// base classes; anything else throws.
				if (value != null && !value.GetType().IsAssignableFrom(typeof(TimeSpanEditorCell)))
					throw new InvalidCastException("Must be a TimeSpanEditorCell");
				base.CellTemplate = value;
			}
		}

        [DefaultValue(false)]
        [Category("Appearance")]
        public bool ShowUpDown
        {
            get { return showUpDown; }
            set { showUpDown = value; }
        }

        [DefaultValue(false)]
        [Category("Appearance")]
        public bool ShowCheckBox
        {
            get { return showCheckBox; }
            set { showCheckBox = value; }
        }

        [Category("Data")]
        [TypeConverter(typeof(SfpeTimeSpanConverter))]
        public TimeSpan MinDuration
		{
			get { return minDuration; }
			set { minDuration = value; }
		}

        [Category("Data")]
        [TypeConverter(typeof(SfpeTimeSpanConverter))]
        public TimeSpan MaxDuration
		{
			get { return maxDuration; }
			set
			{
				// Zero means no upper bound: setting TimeSpan.Zero stores TimeSpan.MaxValue, so
				// the stored maximum is never zero.
				if (value == TimeSpan.Zero) value = TimeSpan.MaxValue;
				maxDuration = value;
			}
		}

        [Category("Behavior")]
        [DefaultValue(false)]
        public bool ChangeValueAtFieldBounds
        {
            get { return changeValueAtFieldBounds; }
            set { changeValueAtFieldBounds = value; }
        }
        /// <summary>
        /// Read by the cell's KeyEntersEditMode and copied onto the editor, along with the
        /// Backspace flag.
        /// </summary>
        [Category("Behavior")]
        [DefaultValue(false)]
        public bool AcceptsDeleteKey
        {
            get { return acceptsDeleteKey; }
            set { acceptsDeleteKey = value; }
        }
        [Category("Behavior")]
        [DefaultValue(false)]
        public bool AcceptsBackSpaceKey
        {
            get { return acceptsBackSpaceKey; }
            set { acceptsBackSpaceKey = value; }
        }
        bool showUpDown = false;
        bool showCheckBox = false;
        /// <summary>
        /// A zero minimum and a MaxValue maximum leave durations unbounded until the column is
        /// configured.
        /// </summary>
        TimeSpan minDuration = TimeSpan.Zero;
        TimeSpan maxDuration = TimeSpan.MaxValue;
        bool changeValueAtFieldBounds = false;
        bool acceptsDeleteKey = false;
        bool acceptsBackSpaceKey = false;
    }
}
