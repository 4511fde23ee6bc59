/*
 * Defines one editable, drawable segment of a FieldPack. Its colors and font styles fall back to
 * the owning pack until they are set locally. The editor passes selection changes and keyboard,
 * wheel and mouse input to the field. Keys and the wheel end any typed edit, then call the virtual
 * Increment, Decrement, GoHome and GoEnd hooks, which do nothing here. Typed input is tracked by
 * EditionInProgress, CurrentTypePos and a buffer sized by MaxChars, and leaving edition calls
 * CommitChanges. A changed Value raises ValueChanged, and DataBindings lets Value be data-bound.
 */
namespace RenbeTra.SmartFieldPackEditor
{
	using System;
	using System.ComponentModel;
	using System.Drawing;
	using System.Windows.Forms;

	/// <summary>
	/// Kept out of the designer toolbox; a field works through its owning FieldPack and that pack's
	/// editor.
	/// </summary>
	[ToolboxItem(false)]
	public class Field : System.ComponentModel.Component, IBindableComponent
	{

		#region Types
		public enum TextAlignments
		{
			Left, Right, Center
		}
		#endregion 

		#region Members

		private string name;
		private int index;
		private Rectangle rectangle = Rectangle.Empty;
		/// <summary>
		/// Holds typed characters. It is null until MaxChars is set, and each set of MaxChars
		/// replaces it with a new empty array.
		/// </summary>
		private char[] editionBuffer;
		private FieldPack ownerFieldPack;
		/// <summary>
		/// Starts at 1 and is overwritten with the owner's FieldSeparatorWidth when OwnerFieldPack
		/// is assigned.
		/// </summary>
		private int separatorWidth = 1;
		private bool selectable = true;
		private bool typeable = true;
		private bool actionable = false;
        private ControlBindingsCollection bindings;
		private object dataSource;
		/// <summary>Color used to display the text in this field.</summary>
		private Color foreColor = Color.Empty;
		/// <summary>Color of the background of this field.</summary>
		private Color backColor = Color.Empty;
		/// <summary>Information about the font of this field.</summary>
		private Licensing.Helpers.LazyBool fontBold			= new Licensing.Helpers.LazyBool();
		/// <summary>
		/// Like fontBold, each LazyBool left unset makes the matching style property read the owner
		/// font instead.
		/// </summary>
		private Licensing.Helpers.LazyBool fontItalic		= new Licensing.Helpers.LazyBool();
		private Licensing.Helpers.LazyBool fontUnderline	= new Licensing.Helpers.LazyBool();
		private Licensing.Helpers.LazyBool fontStrikeout	= new Licensing.Helpers.LazyBool();
		/// <summary>Maximal size of the 'Text' property of this field.</summary>
		private Size maxSize = Size.Empty;

		/// <summary>If a user is entering a value, this is set to true.</summary>
		private bool editionInProgress = false;
		/// <summary>Number of chars of the edition buffer.</summary>
		private int maxChars = 0;
		/// <summary>Current position of the cursor in the key typing buffer field.</summary>
		private int currentTypePos = -1;

		/// <summary>
		/// Raised through RaiseValidating; a handler can set Cancel on the passed CancelEventArgs
		/// for the caller to inspect.
		/// </summary>
		public event System.ComponentModel.CancelEventHandler Validating;

		public event ValueChangedEventHandler ValueChanged;
		public delegate void ValueChangedEventHandler (object sender, ValueChangedEventArgs e);
		#endregion 

		#region Manage changes in OwnerFieldPack
		/// <summary>
		/// Raises the Validating event of this field.
		/// </summary>
		internal void RaiseValidating (CancelEventArgs e)
		{
			if (Validating != null)
			{
				Validating(this, e);
			}
		}
		#endregion 


		#region Properties
		public string Name
		{
			get { return name; }
			set { name = value; }
		}
		public int Index
		{
			get { return index; }
			internal set { index = value; }
		}
		public Rectangle CurrentlyDisplayedAtRect
		{
			get { return rectangle; }
			set { rectangle = value; }
		}
		public char[] EditionBuffer
		{
			get { return editionBuffer; }
		}
		public virtual FieldPack OwnerFieldPack
		{
			get { return ownerFieldPack; }
			// Assigning an owner subscribes to its FontChanged so that a font change clears
			// MaxSize. It also copies the owner's separator width, replacing any value set
			// earlier.
			set
			{
				ownerFieldPack = value;

				this.ownerFieldPack.FontChanged += new RenbeTra.SmartFieldPackEditor.FieldPack.FontChangedEventHandler(this.FieldPack_FontChanged);

				this.separatorWidth = ownerFieldPack.FieldSeparatorWidth;
			}
		}
		
		/// <summary>
		/// Specifies the collection of bindings for the Field
		/// </summary>
		/// <value>The bindings.</value>
		public ControlBindingsCollection DataBindings
		{
			get
			{
				// Created on first access, with this field as the bindable component.
				if (bindings == null)
				{
					 bindings = new ControlBindingsCollection(this);
				}
				return bindings;
			}
		}
		/// <summary>
		/// Gets or sets the binding context.
		/// This implementation is based on the OwnerFieldPack's BindingContext property
		/// </summary>
		/// <value>The binding context.</value>
		public virtual BindingContext BindingContext
		{
			// Delegates to the owner, so OwnerFieldPack must be set before this is read or
			// written.
			get { return OwnerFieldPack.BindingContext; }
			set		{ OwnerFieldPack.BindingContext = value; }
		}
		/// <summary>Gets and sets the value shown by this field.</summary>
		[Bindable(true)]
		public virtual object Value
		{
			get { return dataSource; }
			set 
			{
				// ValueChanged fires only on a real change: a switch between null and non-null, or
				// Equals reporting a difference. For example, setting 5 when Value is already 5
				// raises nothing.
				if ((value == null) != (dataSource == null) || (value != null && !value.Equals(dataSource)))
				{
					dataSource = value;
					if (ValueChanged != null)
					{
						ValueChanged(this, new ValueChangedEventArgs(value));
					}
				}
			}
		}
		/// <summary>Text of the value of this field (convert 'Value' into a string).</summary>
		public virtual string Text
		{
			get
			{
				// A null value shows as an empty string instead of calling ToString on null.
				if (Value == null)
					return "";

				return Value.ToString();
			}
		}
		public int SeparatorWidth
		{
			get { return separatorWidth; }
			set
			{
				separatorWidth = value;
				// Repaints the whole editor so the new spacing shows; the repaint is skipped while
				// there is no owner or editor.
				if (OwnerFieldPack != null && OwnerFieldPack.OwnerEditor != null)
					OwnerFieldPack.OwnerEditor.Invalidate();
			}
		}
		public virtual bool ReadOnly
		{
			get { return fieldreadonly; }
			set
			{
				fieldreadonly = value;
			}
		}
		public virtual bool Selectable
		{
			get { return selectable; }
			set { selectable = value; }
		}
		public virtual bool Typeable
		{
			get { return typeable; }
			set { typeable = value; }
		}
		public virtual bool Actionable
		{
			get { return actionable; }
			set { actionable = value; }
		}
		public bool Selected
		{
			// Compares by reference with the editor's selected field, so both the owner and its
			// editor must be set.
			get { return OwnerFieldPack.OwnerEditor.SelectedField == this; }
		}
		public virtual Color ForeColor
		{
			get
			{
				// An empty color means inherit, so the owner's current ForeColor is used until a
				// color is set; assigning Color.Empty returns to inheriting.
				if (foreColor.IsEmpty == true)
					return ownerFieldPack.ForeColor;
				else
					return foreColor;
			}
			set
			{
				foreColor = value;
				// Tells the owner that a visual attribute changed, so the change can be reflected
				// on screen.
				ownerFieldPack.OnVisualAttributeChanged();
			}
		}
		public virtual Color BackColor
		{
			get
			{
				if (backColor.IsEmpty == true)
					return ownerFieldPack.BackColor;
				else
					return backColor;
			}
			set
			{ 
				backColor = value;
				ownerFieldPack.OnVisualAttributeChanged();
			}
		}
		public bool Bold
		{
			get
			{
				// An unset flag reads the owner's current font each time, so later changes to the
				// owner's font are seen without copying them.
				if ( this.fontBold.IsUnset == true )
					return this.ownerFieldPack.Font.Bold;
				else
					return this.fontBold.Value;
			}
			set
			{ 
				fontBold.Value = value;
				ownerFieldPack.OnVisualAttributeChanged();
				// A style change can change the text width, so the cached MaxSize is cleared the
				// same way an owner font change clears it.
				this.FieldPack_FontChanged( this, EventArgs.Empty );
			}
		}
		public bool Italic
		{
			get
			{
				if ( this.fontItalic.IsUnset == true )
					return this.ownerFieldPack.Font.Italic;
				else
					return this.fontItalic.Value;
			}
			set
			{ 
				fontItalic.Value = value;
				ownerFieldPack.OnVisualAttributeChanged();
				this.FieldPack_FontChanged( this, EventArgs.Empty );
			}
		}
		public bool Underline
		{
			get
			{
				if ( this.fontUnderline.IsUnset == true )
					return this.ownerFieldPack.Font.Underline;
				else
					return this.fontUnderline.Value;
			}
			set 
			{ 
				fontUnderline.Value = value;
				ownerFieldPack.OnVisualAttributeChanged();
				this.FieldPack_FontChanged( this, EventArgs.Empty );
			}
		}
		public virtual Font Font
		{
			get
			{
				Font font = ownerFieldPack.Font;
				// A new Font is built only when at least one effective style is on; otherwise the
				// owner's Font object is returned as is. The styles combine all four effective
				// flags, so a Bold set to true with the others unset keeps any italic the owner
				// font already has.
				if (Bold || Italic || Strikeout || Underline)
					font = new Font(
						font,
						(Bold	? FontStyle.Bold : 0) |
						(Italic	? FontStyle.Italic : 0) |
						(Strikeout	? FontStyle.Strikeout : 0) |
						(Underline	? FontStyle.Underline : 0));
				return font;
			}
		}
		public bool Strikeout
		{
			get
			{
				if ( this.fontStrikeout.IsUnset == true )
					return this.ownerFieldPack.Font.Strikeout;
				else
					return this.fontStrikeout.Value;
			}
			set
			{
				fontStrikeout.Value = value;
				ownerFieldPack.OnVisualAttributeChanged();
			}
		}
		public virtual TextAlignments TextAlignment
		{
			// The base field always centers its text; Draw swaps Left and Right under
			// right-to-left.
			get { return Field.TextAlignments.Center; }
		}
		protected Size MaxSize
		{
			get { return maxSize; }
			set { maxSize = value; }
		}
		public virtual bool EditionInProgress
		{
			get { return editionInProgress; }
			set
			{
				// Entering edition resets the typing position to 0, and the last line sets it back
				// to -1 whenever edition is off.
				if (!editionInProgress)
					if (value) CurrentTypePos = 0;

				// The flag is cleared before CommitChanges because the base CommitChanges sets
				// EditionInProgress to false again. With the flag already false, that inner call
				// takes the else branch and does not commit a second time.
				if (editionInProgress && !value)
				{
					editionInProgress = value;
					CommitChanges();
				}
				else
					editionInProgress = value;

				if (!editionInProgress) CurrentTypePos = -1;
			}
		}
		protected virtual int ValueCurrentlyInEdition
		{
			get
			{
				// With no typing in progress, the value is read from Value, which then has to hold
				// an int.
				if (CurrentTypePos == -1)
					return (int)Value;
				int returnedValue = 0;
				// Otherwise the first CurrentTypePos buffer entries are weighted by powers of ten,
				// most significant first; with CurrentTypePos 3 the weights are 100, 10 and 1.
				for (int i = 0; i < CurrentTypePos; i++)
					returnedValue += editionBuffer[i] * (int)Math.Pow(10, CurrentTypePos - i - 1);
				return returnedValue;
			}
		}
		protected int CurrentTypePos
		{
			get { return currentTypePos; }
			set { currentTypePos = value; }
		}
		public int MaxChars
		{
			get { return maxChars; }
			set
			{
				maxChars = value;
				// Replaces the buffer and discards any typed characters; a value of 0 gives an
				// empty array.
				editionBuffer = new char[maxChars];
			}
		}

		
		private bool fieldreadonly;
		#endregion

		#region Manage changes in associated FieldPack
		private void FieldPack_FontChanged(object sender, System.EventArgs e)
		{
			// Size.Empty marks the cached maximum size as unknown after a font change.
			MaxSize = Size.Empty;
		}
		#endregion 

		#region Methods
		protected virtual void OnEditorLostFocus(object sender, System.EventArgs e)
		{
			// Losing focus ends any typed edit, which commits it through the EditionInProgress
			// setter.
			EditionInProgress = false;
		}
		public virtual string GetText(object value)
		{
			return Text;
		}
		public virtual void OnDeselect()
		{
			// Removes the handler added by OnSelect; a new delegate for the same target and method
			// unsubscribes the earlier one.
			ownerFieldPack.OwnerEditor.LostFocus			-= new EventHandler(this.OnEditorLostFocus);

			EditionInProgress = false;
		}
		public virtual void OnSelect()
		{
			// Must be paired with OnDeselect, otherwise repeated selections add more than one
			// LostFocus handler to the editor.
			ownerFieldPack.OwnerEditor.LostFocus			+= new EventHandler(this.OnEditorLostFocus);
		}
		protected System.Drawing.Rectangle TransformRectIfRTL(System.Drawing.Rectangle rect)
		{
			return OwnerFieldPack.OwnerEditor.TransformRectangleIfRTL(rect);
		}
		public virtual void Draw(Graphics graphics, Rectangle rect, bool selected)
		{
			// The highlight is widened by one pixel on each side, and under right-to-left it is
			// first shifted one pixel left. It is skipped while the pack shows a drop-down, unless
			// the editor asks for highlighting then.
			if ((selected == true)&&(OwnerFieldPack.Enabled == true))
			{
				Rectangle backgroundRect = rect;
				if (OwnerFieldPack.OwnerEditor.IsRightToLeft == true)
					backgroundRect.Offset(-1, 0);
				backgroundRect.Inflate(1, 0);
				if ((OwnerFieldPack.InEditionWithDropDown == false) || (OwnerFieldPack.OwnerEditor.HighlightPackWhenDroppedDown == true))
				{
					using (Brush brush = new SolidBrush(SystemColors.Highlight))
					{
						graphics.FillRectangle(brush, TransformRectIfRTL(backgroundRect));
					}
				}
			}

			Color color;
			// Order of precedence: selected with the pack enabled, then editor or pack disabled,
			// then the normal color, and read-only last.
			if (selected == true && OwnerFieldPack.Enabled == true)
				color = SystemColors.HighlightText;
			else if (!OwnerFieldPack.OwnerEditor.Enabled || !OwnerFieldPack.Enabled)
				color = OwnerFieldPack.OwnerEditor.DisabledForeColor;
			else if (!ReadOnly)
				color = ForeColor;
			else
				color = OwnerFieldPack.OwnerEditor.ReadonlyForeColor;

			int format;
			if (TextAlignment == TextAlignments.Center)
				format = Win32Calls.DT_CENTER;
			else if (TextAlignment == TextAlignments.Left)
				format = Win32Calls.DT_LEFT;
			else
				format = Win32Calls.DT_RIGHT;
			// Left and right swap under right-to-left so that alignment follows the reading
			// direction; center is unchanged.
			if (OwnerFieldPack.OwnerEditor.IsRightToLeft == true)
			{
				if (format == Win32Calls.DT_LEFT)
					format = Win32Calls.DT_RIGHT;
				else if (format == Win32Calls.DT_RIGHT)
					format = Win32Calls.DT_LEFT;
			}

			Rectangle textRect = TransformRectIfRTL(rect);

			Win32Calls.DrawText(graphics, Text, ref textRect, Font, color, format | Win32Calls.DT_VCENTER | Win32Calls.DT_SINGLELINE | (OwnerFieldPack.OwnerEditor.IsRightToLeft ? Win32Calls.DT_RTLREADING : 0));
		}
		public virtual Size GetSize(Graphics graphics)
		{
			return GetSize(graphics, Text);
		}
		protected Size GetSize(Graphics graphics, string text)
		{
			int fit, dx;
			Size textSize = Win32Calls.GetTextExtentExt(graphics, text, Font, out fit, out dx);
			// The height comes from the font's line height rather than the measured extent, so
			// text measured with the same Font reports the same height.
			textSize.Height = Font.Height;
			return textSize;
		}
		public virtual void Increment()
		{
		}
		public virtual void Decrement()
		{
		}
		public virtual void GoHome()
		{
		}
		public virtual void GoEnd()
		{
		}
		protected virtual void CommitChanges()
		{
			// The base commit only leaves edition; the setter does not call it again because the
			// flag is already false by then.
			EditionInProgress = false;
		}
		/// <summary>
		/// Returns true if 'c' is a valid char for editing this field.
		/// Usefull for manual char typing.
		/// This function must be overriden by children class.
		/// </summary>
		public virtual bool IsValidChar(char c)
		{
			return false;
		}
		/// <summary>Manage manual typing of values.</summary>
		public virtual void OnKeyPress(KeyPressEventArgs e, out bool outOfEdition)
		{
			outOfEdition = false;
		}
		/// <summary>Manage keyboard input.</summary>
		public virtual void OnKeyDown(KeyEventArgs e)
		{
			// A read-only field ignores every key, so a key press does not end a typed edit here.
			if (ReadOnly)
				return;

			// Up and keypad plus increment, Down and keypad minus decrement; Home acts only
			// without modifiers, while End acts with any modifiers.
			if (e.KeyCode == Keys.Up || e.KeyCode == Keys.Add)
			{
				EditionInProgress = false;
				Increment();
			}
			else if (e.KeyCode == Keys.Down || e.KeyCode == Keys.Subtract)
			{
				EditionInProgress = false;
				Decrement();
			}
			else if (e.KeyCode == Keys.Home)
			{
				EditionInProgress = false;
				if (e.Modifiers == 0)
					GoHome();
			}
			else if (e.KeyCode == Keys.End)
			{
				EditionInProgress = false;
				GoEnd();
			}
		}
		/// <summary>Manage mouse wheel use.</summary>
		public virtual void OnMouseWheel(MouseEventArgs e)
		{
			EditionInProgress = false;

			// get wheel delta from event
			int delta = e.Delta / 120;

			if (delta > 0)
			{
				// up
				for (int i = 0; i < delta; i++)
					Increment();
			}
			else
			{
				// down
				for (int i = 0; i < -delta; i++)
					Decrement();
			}
		}
		public virtual void OnMouseDown(MouseEventArgs e)
		{
		}
		public virtual void OnMouseUp(MouseEventArgs e)
		{
		}
		public virtual void OnMouseMove(MouseEventArgs e)
		{
		}
		public virtual void OnMouseEnter(EventArgs e)
		{
		}
		public virtual void OnMouseLeave(EventArgs e)
		{
		}
		#endregion
  
	}
}
