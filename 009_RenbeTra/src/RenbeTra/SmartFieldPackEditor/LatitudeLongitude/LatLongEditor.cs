/*
 * Hosts a latitude pack and a longitude pack in one editor. Backing fields keep each coordinate's
 * value, null string and precision, plus the shared field layout, and InitFieldPacks copies them
 * into each pack it creates. InitFieldPacks removes the packs after the optional first one and
 * rebuilds the visible ones; it is skipped between BeginInit and EndInit, so properties set there
 * take effect in one rebuild at EndInit. The Latitude and Longitude setters normalize input to
 * null or a value and push it to the pack. Pack ValueChanged events refresh Text and raise
 * LatitudeChanged or LongitudeChanged.
 */
using System;
using System.Windows.Forms;
using System.ComponentModel;
using System.ComponentModel.Design;

namespace RenbeTra.SmartFieldPackEditor.LatitudeLongitude {
	[LicenseProvider(typeof(Licensing.EditorLicenseProvider))]
	public class LatLongEditor : FieldPackEditor, ISupportInitialize {

		#region Constructor

		public LatLongEditor(): base() {
		}

		#endregion

		#region Event

		private EventHandler evLatitudeChanged = null;
		public event EventHandler LatitudeChanged {
			add { evLatitudeChanged += value; }
			remove { evLatitudeChanged -= value; }
		}

		private EventHandler evLongitudeChanged = null;
		public event EventHandler LongitudeChanged {
			add { evLongitudeChanged += value; }
			remove { evLongitudeChanged -= value; }
		}

		#endregion

		#region Init

		#region Before-Init variables
		/// <summary>
		/// Null while the coordinate is hidden. Setters then only update the backing fields, and
		/// the getters fall back to them.
		/// </summary>
		private LatitudeFieldPack latitudePack = null;
		private LongitudeFieldPack longitudePack = null;

		private bool latitudeVisibility = false;
		private bool longitudeVisibility = false;
		private int latitudePrecision = 0;
		private int longitudePrecision = 0;

		private bool latitudeAcceptsDeleteKey = false;
		private bool latitudeAcceptsBackSpaceKey = false;
		private bool longitudeAcceptsDeleteKey = false;
		private bool longitudeAcceptsBackSpaceKey = false;

		private string latitudeNullString = "";
		private string longitudeNullString = "";

		/// <summary>
		/// True only between BeginInit and EndInit; while it is set, InitFieldPacks returns at
		/// once.
		/// </summary>
		private bool initializing = false;
		#endregion

		#region ISupportInitialize Members

		public override void BeginInit() {
			initializing = true;
			base.BeginInit();
		}

		/// <summary>
		/// The flag is cleared before InitFieldPacks, otherwise the rebuild would return early.
		/// </summary>
		public override void EndInit() {
			initializing = false;
			InitFieldPacks();
			base.EndInit();
		}
		#endregion

		#endregion

		#region Properties

		#region ReadOnly
		/// <summary>
		/// Passed to both pack constructors and to existing packs through VisibleFields.
		/// </summary>
		public enum VisibleFieldsMode {
			DegMinSec,
			DegMin,
			Deg
		}

		#endregion

		#region Latitude
		#region Latitude Parts
		[Category("Appearance")]
		[DefaultValue(false)]
		public bool LatitudeVisibility {
			get {
				return latitudeVisibility;
			}
			set {
				// The early return compares the request with whether a pack exists, not with the
				// stored flag. Showing an already built pack, or hiding one that isn't built,
				// changes nothing.
				if (
					((latitudePack == null) && !value) ||
					((latitudePack != null) && value)
					)
					return;

				latitudeVisibility = value;
				InitFieldPacks();

				// Runs the stored value back through the Latitude setter. It only touches the new
				// pack if the pack's null state or value differs from the stored value.
				Latitude = latValue;
			}
		}

		[Category("Appearance")]
		[DefaultValue("")]
		public string LatitudeNullString {
			get {
				return latitudeNullString;
			}

			// The null string goes to the current pack and is kept for future packs. The Latitude
			// setter also turns a string equal to it into null.
			set {
				if (latitudePack != null)
					latitudePack.NullString = value;

				latitudeNullString = value;
				Refresh();
			}
		}

		#endregion

		#region Key behavior
		[Category("Behavior")]
		[DefaultValue(false)]
		public bool LatitudeAcceptsDeleteKey {
			get {
				return latitudeAcceptsDeleteKey;
			}

			set {
				// Stored, and copied to the pack only if one exists right now.
				latitudeAcceptsDeleteKey = value;
				if (latitudePack != null)
					latitudePack.AcceptsDeleteKey = latitudeAcceptsDeleteKey;
			}
		}

		[Category("Behavior")]
		[DefaultValue(false)]
		public bool LatitudeAcceptsBackSpaceKey {
			get {
				return latitudeAcceptsBackSpaceKey;
			}

			set {
				latitudeAcceptsBackSpaceKey = value;
				if (latitudePack != null)
					latitudePack.AcceptsBackSpaceKey = latitudeAcceptsBackSpaceKey;
			}
		}

		#endregion

		#region View
		[Category("Appearance")]
		[DefaultValue(0)]
		public int LatitudePrecision {
			get {
				return latitudePrecision;
			}

			set {
				// The accepted range is 0 to 4 inclusive. For example, 5 throws before any state
				// changes.
				if ((value < 0) || (value > 4))
					throw (new ArgumentException(StringsRes.ValueRange + " [" + 0 + "," + 4 + "]"));

				latitudePrecision = value;
				if (latitudePack != null)
					latitudePack.Precision = latitudePrecision;
			}
		}
		#endregion
		#endregion

		#region Longitude
		#region Longitude Parts
		[Category("Appearance")]
		[DefaultValue(false)]
		public bool LongitudeVisibility {
			get {
				return longitudeVisibility;
			}
			set {
				if (
					((longitudePack == null) && !value) ||
					((longitudePack != null) && value)
					)
					return;

				longitudeVisibility = value;

				InitFieldPacks();

				Longitude = longValue;
			}
		}

		[Category("Appearance")]
		[DefaultValue("")]
		public string LongitudeNullString {
			get {
				return longitudeNullString;
			}

			set {
				if (longitudePack != null)
					longitudePack.NullString = value;

				longitudeNullString = value;
				Refresh();
			}
		}

		#endregion

		#region Key behavior
		[DefaultValue(false)]
		[Category("Behavior")]
		public bool LongitudeAcceptsDeleteKey {
			get {
				return longitudeAcceptsDeleteKey;
			}

			set {
				longitudeAcceptsDeleteKey = value;
				if (longitudePack != null)
					longitudePack.AcceptsDeleteKey = longitudeAcceptsDeleteKey;
			}
		}

		[DefaultValue(false)]
		[Category("Behavior")]
		public bool LongitudeAcceptsBackSpaceKey {
			get {
				return longitudeAcceptsBackSpaceKey;
			}

			set {
				longitudeAcceptsBackSpaceKey = value;
				if (longitudePack != null)
					longitudePack.AcceptsBackSpaceKey = longitudeAcceptsBackSpaceKey;
			}
		}

		#endregion

		#region View
		[DefaultValue(0)]
		[Category("Appearance")]
		public int LongitudePrecision {
			get {
				return longitudePrecision;
			}

			set {
				if ((value < 0) || (value > 4))
					throw (new ArgumentException(StringsRes.ValueRange + " [" + 0 + "," + 4 + "]"));

				longitudePrecision = value;
				if (longitudePack != null)
					longitudePack.Precision = longitudePrecision;
			}
		}
		#endregion

		#endregion

		#region Format

		/// <summary>
		/// Shared by both packs; the default shows degrees, minutes and seconds.
		/// </summary>
		private VisibleFieldsMode visibleFields = VisibleFieldsMode.DegMinSec;

		[Category("Appearance")]
		[DefaultValue(VisibleFieldsMode.DegMinSec)]
		public VisibleFieldsMode VisibleFields {
			get {
				return visibleFields;
			}

			set {
				// An unchanged value returns early. Otherwise existing packs are updated in place
				// without a rebuild.
				if (visibleFields == value)
					return;

				visibleFields = value;
				if (longitudePack != null)
					longitudePack.VisibleFields = visibleFields;
				if (latitudePack != null)
					latitudePack.VisibleFields = visibleFields;
			}
		}

		#endregion

		#region Private procedures

		/// <summary>
		/// Rebuilds the pack list as latitude, then a spacer, then longitude, depending on the
		/// visibility flags. Each new pack takes the stored value, null string, precision and
		/// layout.
		/// </summary>
		private void InitFieldPacks() {
			if (initializing)
				return;

			// When ShowUpDown is true the pack at index 0 is kept; all packs from index n onward
			// are removed until Count equals n.
			int n = ShowUpDown ? 1 : 0;
			while (Count > n)
				RemoveFieldPack(n);

			// References are cleared so that a hidden coordinate reads and writes only its backing
			// field.
			latitudePack = null;
			longitudePack = null;

			if (latitudeVisibility) {
				latitudePack = new LatitudeFieldPack(visibleFields, latitudePrecision);
				AddFieldPack(latitudePack);
				latitudePack.ValueChanged += new EventHandler(latitudePack_ValueChanged);
				latitudePack.FixedWidth = false;
				latitudePack.Value = latValue;
				latitudePack.NullString = LatitudeNullString;
				latitudePack.SeparatorWidth = 0;
			}

			if (longitudeVisibility) {
				// With both coordinates shown, a non-valued, non-null pack holding one space
				// separates them. Its zero separator widths make that space the only gap.
				if (latitudeVisibility) {
					FieldPack pack = new FieldPack();
					AddFieldPack(pack);
					pack.IsValued = false;
					pack.IsNull = false;
					pack.AddField(new StaticField(" "));
					pack.SeparatorWidth = 0;
					pack.FieldSeparatorWidth = 0;
				}

				longitudePack = new LongitudeFieldPack(visibleFields, longitudePrecision);
				AddFieldPack(longitudePack);
				longitudePack.ValueChanged += new EventHandler(longitudePack_ValueChanged);
				longitudePack.FixedWidth = false;
				longitudePack.Value = longValue;
				longitudePack.NullString = LongitudeNullString;
			}

		}

		void longitudePack_ValueChanged(object fieldPack, EventArgs eventargs) {
			OnLongitudeChanged((FieldPack)fieldPack, eventargs);
		}

		/// <summary>
		/// Text is recomputed before subscribers are called, so handlers see the new text. The
		/// sender is the pack, not the editor.
		/// </summary>
		protected virtual void OnLongitudeChanged(FieldPack fieldPack, EventArgs eventargs) {
			Text = GetText();
			if (evLongitudeChanged != null)
				evLongitudeChanged(fieldPack, eventargs);
		}

		void latitudePack_ValueChanged(object fieldPack, EventArgs eventargs) {
			OnLatitudeChanged((FieldPack)fieldPack, eventargs);
		}

		protected virtual void OnLatitudeChanged(FieldPack fieldPack, EventArgs eventargs) {
			Text = GetText();
			if (evLatitudeChanged != null)
				evLatitudeChanged(fieldPack, eventargs);
		}

		#endregion
		#endregion

		#region Lat-Long

		/// <summary>
		/// Text is derived from the packs, so it is hidden from designer serialization and
		/// read-only in the property grid.
		/// </summary>
		[Category("Data")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[RefreshProperties(RefreshProperties.All)]
		[ReadOnly(true)]
		public override string Text {
			get {
				return base.Text;
			}

			set {
				base.Text = value;
			}
		}

		/// <summary>
		/// Re-entry guard: a Latitude set that starts while another is in progress returns at once.
		/// </summary>
		private bool latValueSynchro = false;

		/// <summary>
		/// Holds the normalized value; null means empty. It starts as decimal 0 to match
		/// DefaultValue.
		/// </summary>
		private Object latValue = (decimal)0;

		[Category("Data")]
		[DefaultValue(typeof(decimal), "0")]
		[TypeConverter(typeof(LatLongConverter))]
		public Object Latitude {
			get {
				// While the pack exists, the getter reflects user edits rather than the last value
				// assigned.
				return (latitudePack == null ? latValue : latitudePack.Value);
			}

			set {
				if (latValueSynchro == true)
					return;

				latValueSynchro = true;
				try {
					object tmpValue = value;
					if (tmpValue != null) {
						// Objects that aren't IConvertible become decimal when their
						// TypeDescriptor converter allows it; otherwise they pass through
						// unchanged.
						if (!(tmpValue is IConvertible)) {
							TypeConverter converter = TypeDescriptor.GetConverter(tmpValue);
							if (converter.CanConvertTo(typeof(decimal)) == true)
								tmpValue = converter.ConvertTo(tmpValue, typeof(decimal));
						}
					}

					// An empty string, a string equal to LatitudeNullString, and DBNull all become
					// null.
					if (tmpValue is string) {
						if (latitudeNullString.Equals(tmpValue) || ((tmpValue as string).Length == 0))
							tmpValue = null;
					} else if (tmpValue == DBNull.Value)
						tmpValue = null;

					// Stored even when the pack is hidden, so a later rebuild shows it.
					latValue = tmpValue;

					if (latitudePack != null) {
						// Writes to the pack only when the null state differs or a non-null value
						// isn't Equal to the pack's value. Equals depends on type: a boxed int 10
						// isn't Equal to a boxed decimal 10, so that case still writes.
						if (
							((tmpValue == null) && !latitudePack.IsNull) || 
							((tmpValue != null) && latitudePack.IsNull) ||
							((tmpValue != null) && !tmpValue.Equals(latitudePack.Value))
					   ) {
							bool oldIsNull = latitudePack.IsNull;

							latitudePack.Value = tmpValue;

							// When the pack switches between null and non-null, selection moves to
							// the first editable field.
							if (
								(oldIsNull && !latitudePack.IsNull) ||
								(!oldIsNull && latitudePack.IsNull)
							   )
								SelectFirstEditableField();
						}
					}

				} finally {
					// Reset in finally so that an exception from the pack doesn't leave every
					// later set ignored.
					latValueSynchro = false;
				}
			}
		}

		private bool longValueSynchro = false;

		private Object longValue = (decimal)0;

		[Category("Data")]
		[DefaultValue(typeof(decimal), "0")]
		[TypeConverter(typeof(LatLongConverter))]
		public Object Longitude {
			get {
				return (longitudePack == null ? longValue : longitudePack.Value);
			}

			// Mirrors the Latitude setter, using the longitude null string, backing field and
			// pack.
			set {
				if (longValueSynchro == true)
					return;

				longValueSynchro = true;
				try {
					object tmpValue = value;
					if (tmpValue != null) {
						if (!(tmpValue is IConvertible)) {
							TypeConverter converter = TypeDescriptor.GetConverter(tmpValue);
							if (converter.CanConvertTo(typeof(decimal)) == true)
								tmpValue = converter.ConvertTo(tmpValue, typeof(decimal));
						}
					}

					if (tmpValue is string) {
						if (longitudeNullString.Equals(tmpValue) || ((tmpValue as string).Length == 0))
							tmpValue = null;
					} else if (tmpValue == DBNull.Value)
						tmpValue = null;

					longValue = tmpValue;

					if (longitudePack != null) {
						if (
							((tmpValue == null) && !longitudePack.IsNull) ||
							((tmpValue != null) && longitudePack.IsNull) ||
							((tmpValue != null) && !tmpValue.Equals(longitudePack.Value))
					   ) {
							bool oldIsNull = longitudePack.IsNull;

							longitudePack.Value = tmpValue;

							if (
								(oldIsNull && !longitudePack.IsNull) ||
								(!oldIsNull && longitudePack.IsNull)
							   )
								SelectFirstEditableField();
						}
					}
				} finally {
					longValueSynchro = false;
				}
			}
		}
		#endregion
	}
}
