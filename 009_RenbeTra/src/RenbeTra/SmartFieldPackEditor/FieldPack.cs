using System;
using System.Collections;
using System.Drawing;
using System.ComponentModel;
using System.Globalization;
using System.Windows.Forms;
using System.Runtime.Serialization.Formatters;

namespace RenbeTra.SmartFieldPackEditor
{
	/// <summary>
	/// A FieldPack has a set of Fields and is contained in a FieldPackEditor.
	/// To programa a new type of fieldpack with a custom behavior, derive from this class.
	/// </summary>
	[ToolboxItem(false)]
	public class FieldPack : System.ComponentModel.Component, System.Collections.IEnumerable, IComponent, IDisposable, IBindableComponent
	{
		/// <summary>
		/// Constructor
		/// </summary>
		public FieldPack()
		{
		}

        /// <summary>
        /// Field returned when a requested field does not exist
        /// </summary>
        public Field EmptyField = new EmptyField();

        private ArrayList mFields = new ArrayList();

        /// <summary>
        /// Name of this FieldPack (this may be used for the Field Validators IsValid methods)
        /// </summary>
        private string mName = "";
        public string Name
        {
            get { return mName; }
            set { mName = value; }
        }

        /// <summary>
        /// Indicates whether the FieldPack's fields will accept the Delete Key
        /// </summary>
        private bool mAcceptsDeleteKey = false;
        public bool AcceptsDeleteKey
        {
            get { return mAcceptsDeleteKey; }
            set { mAcceptsDeleteKey = value; }
        }

        /// <summary>
        /// Indicates whether the FieldPack's fields will accept the BackSpace Key
        /// </summary>
        private bool mAcceptsBackSpaceKey = false;
        public bool AcceptsBackSpaceKey
        {
            get { return mAcceptsBackSpaceKey; }
            set { mAcceptsBackSpaceKey = value; }
        }

        public virtual CultureInfo CultureInfo
        {
            get
            {
                // Without an owner editor, a copy of the current culture is returned, so changes
                // made by a caller do not affect the thread's culture.
                if (OwnerEditor == null)
                {
                    return (CultureInfo)CultureInfo.CurrentCulture.Clone();
                }

                return OwnerEditor.CultureInfo;
            }
        }
        
        /// <summary>
        /// Index of the current FieldPack : This will determine its position in the parent's FieldPack Collection.
        /// </summary>
        private int mIndex = 0;
        public int Index
        {
            get { return mIndex; }
            internal set { mIndex = value; }
        }
        
        /// <summary>
        /// If this FieldPack is anchored to the left side of the OwnerEditor, then it will not disappear
        /// or start scrolling when OwnerEditor gets scrolled
        /// </summary>
        private bool mAnchored = false;
        public virtual bool Anchored
        {
            get { return mAnchored; }
            set { mAnchored = true; }
        }

        
		public delegate void FontChangedEventHandler(object sender, System.EventArgs e);
        
		/// <summary>
		/// returns the editor owning this fieldpack or null
		/// </summary>
        private FieldPackEditor mOwnerEditor = null;
        public virtual FieldPackEditor OwnerEditor
        {
            get { return mOwnerEditor; }
            // A null value throws here when subscribing. Each assignment adds one more FontChanged
            // handler and never removes the earlier one, so assigning the same editor twice makes
            // font events fire twice.
            set
            {
                mOwnerEditor = value;
                // EmptyField is linked to this pack only when an owner editor is assigned.
                EmptyField.OwnerFieldPack = this;
                mOwnerEditor.FontChanged += new System.EventHandler(this.OwnerEditor_FontChanged);
            }
        }
        /// <summary>
        /// Indicate wether to draw the field pack when drawin the editor.
        /// </summary>
        private bool mVisible = true;
        public bool Visible { get { return mVisible; } set { mVisible = value; } }

        /// <summary>
        /// Returns false when the FieldPack is empty
        /// </summary>
        private bool mIsValued = true;
        public bool IsValued { get { return mIsValued; } set { mIsValued = value; } }

        /// <summary>
        /// Allow the FieldPack to be set to null.
        /// </summary>
        private bool mIsNull = true;
        public bool IsNull { get { return mIsNull; } set { mIsNull = value; } }

        /// <summary>
        /// Specifies whether this control is tabable.
        /// </summary>
        private bool mTabable = true;
        public virtual bool Tabable { get { return mTabable; } set { mTabable = value; } }

        /// <summary>
        /// To be declared for each fieldpack, used when Value is set to nul, is used to format the output of the Text
        /// This string will be displayed instead of the value
        /// </summary>
        public event System.EventHandler NullStringChanged;
        private string mNullString = "";
        public string NullString
        {
            get { return mNullString; }
            set
            {
                mNullString = value;
                // The placeholder pack copies NullString when it is created, so it is dropped here
                // and rebuilt with the new text the next time it is read.
                if (mEmptyFieldPack != null)
                {
                    ResetEmptyFieldPack();
                }
                if (NullStringChanged != null)
                {
                    NullStringChanged(this, EventArgs.Empty);
                }
            }
        }

        /// <summary>
        /// True if the Fieldpack can be edited using a custom DropDown window.
        /// </summary>
        private bool mCanBeEditedWithDropDown = false;
        public bool CanBeEditedWithDropDown { get { return mCanBeEditedWithDropDown; } set { mCanBeEditedWithDropDown = value; } }

        /// <summary>
        /// True if the Fieldpack editor is currently opened with a dropdown window for editing it.
        /// </summary>
        private bool mInEditionWithDropDown = false;
        public bool InEditionWithDropDown { get { return mInEditionWithDropDown; } set { mInEditionWithDropDown = value; } }
        
        // Null fieldpack related properties : The null fieldpack is the fieldpack that displays NullString in a FieldPackEditor. 
        //It is displayed when all the fieldpacks fields are deleted ie when the Text is an empty string
        private EmptyFieldPack mEmptyFieldPack = null;
        public EmptyFieldPack EmptyFieldPack
        {
            get
            {
                if (mEmptyFieldPack == null)
                {
                    mEmptyFieldPack = new EmptyFieldPack(this, NullString);
                    // The placeholder takes the owner editor that exists at the time it is first
                    // read; a later change of OwnerEditor does not reach it.
                    mEmptyFieldPack.OwnerEditor = OwnerEditor;
                }
                return mEmptyFieldPack;
            }
        }
        protected void ResetEmptyFieldPack() { mEmptyFieldPack = null; }

        #region Field Collection

        public void AddField(Field field)
        {
            // ArrayList.Add returns the new position, so a field's Index matches its slot.
            field.Index = mFields.Add(field);
            field.OwnerFieldPack = this;
            field.DataBindings.CollectionChanged += new System.ComponentModel.CollectionChangeEventHandler(this.DataBindings_CollectionChanged);
            field.ValueChanged += new Field.ValueChangedEventHandler(this.OnFieldValueChanged);
            if (OwnerEditor != null)
            {
                OwnerEditor.OnFieldAdded(new FieldAddedEventArgs(field));
            }
        }

        public void InsertField(Field field, int index)
        {
            // Inserting shifts the later fields, but their stored Index values are not updated.
            mFields.Insert(index, field);
            field.Index = index;
            field.OwnerFieldPack = this;
            field.DataBindings.CollectionChanged += new System.ComponentModel.CollectionChangeEventHandler(this.DataBindings_CollectionChanged);
            field.ValueChanged += new Field.ValueChangedEventHandler(this.OnFieldValueChanged);
            if (OwnerEditor != null)
            {
                OwnerEditor.OnFieldAdded(new FieldAddedEventArgs(field));
            }
        }

        protected virtual void OnFieldValueChanged(object sender, ValueChangedEventArgs e)
        {
            // Changes that come from the pack's own Value setter or from UpdateFields are ignored
            // here, so a field update does not feed back into Value and start a loop.
            if (IsInsideValueSet)
                return;
            if (IsInsideUpdateFields)
                return;

            // Re-calculates the Value property from the fields
            bool success = ComputeAndSetValueFromField(sender as Field, (sender as Field).Value);
        }

        public virtual bool ComputeAndSetValueFromField(Field editedField, object value)
        {
            // Value is assigned only when it really differs, using Equals, so equal values raise
            // no ValueChanged and trigger no relayout. In this base class the getter always
            // returns null, so any non-null value is assigned.
            if (((Value == null) && (value != null)) || ((Value != null) && (!Value.Equals(value))))
            {
                Value = value;
                return true;
            }

            return false;
        }

        private void DataBindings_CollectionChanged(object sender, System.ComponentModel.CollectionChangeEventArgs e)
        {
        }

        public virtual void OnKeyDown(KeyEventArgs e)
        {
            // Home ends the edit in the selected field. Ctrl+Home moves to the start of the pack;
            // plain Home still goes on to the field.
            if (e.KeyCode == Keys.Home)
            {
                // This throws if there is no owner editor or no field is selected.
                OwnerEditor.SelectedField.EditionInProgress = false;
                if (e.Modifiers == Keys.Control)
                {
                    GoHome();
                    return;
                }
            }
            else if ((e.KeyCode == Keys.End) && (e.Modifiers == Keys.Control))
            {
                return;
            }
            OwnerEditor.SelectedField.OnKeyDown(e);
        }

        public virtual void OnMouseWheel(MouseEventArgs e)
        {
            OwnerEditor.SelectedField.OnMouseWheel(e);
        }

		// ClearFields : clears the collection	
        protected void ClearFields()
        {
            // Only the list is emptied; the fields are not disposed here and their event handlers
            // stay attached.
            mFields.Clear();

            if (OwnerEditor != null)
            {
                OwnerEditor.ClearField(this);
            }
        }

        // Count : Returns the number of fields
        public int Count
        {
            get
            {
                return mFields.Count;
            }
        }

        // GetField : returns the field with the Index index.	
        public Field GetField(int index)
        {
            // An index out of range, including a negative one, returns the shared EmptyField
            // instead of throwing.
            if ((index >= 0) && (index < mFields.Count))
                return (Field)mFields[index];
            else
                return this.EmptyField;
        }

        // GetField : returns the field with the Index index.	
        public Field GetField(string fieldName)
        {
            foreach (Field field in mFields)
            {
                // The first field whose Name matches is returned, so when names repeat the later
                // ones cannot be reached by name.
                if (field.Name == fieldName)
                    return field;
            }
            return this.EmptyField;
        }

        public int GetFieldIndex(string fieldName)
        {
            int j = -1;
            for (int i = 0; i < mFields.Count; i++)
            {
                Field field = (Field)mFields[i];
                if (field.Name == fieldName)
                {
                    j = i;
                    break;
                }
            }
            return j;
        }

        // RemoveField : Removes the field with the index_ index	
        public void RemoveField(int index)
        {
            // A negative index is passed on, and ArrayList throws for it.
            if (index < mFields.Count)
                mFields.RemoveAt(index);
        }

        #endregion

        #region IBindableComponent Interface Implementation

        private ControlBindingsCollection dataBindings = null;
        private System.Windows.Forms.BindingContext bindingContext = null;

        public ControlBindingsCollection DataBindings
        {
            get
            {
                if (((dataBindings)) == null)
                {
                    dataBindings = new System.Windows.Forms.ControlBindingsCollection(this);
                }
                return ((dataBindings));
            }
        }

        public System.Windows.Forms.BindingContext BindingContext
        {
            get
            {
                if (((this.bindingContext)) == null)
                {
                    this.bindingContext = new System.Windows.Forms.BindingContext();
                }
                return ((this.bindingContext));
            }
            set
            {
            }
        }

        #endregion

        // Validation of a FieldPack
        /// <summary>
        /// Occurs when fieldpack is being validated
        /// </summary>
        public event System.ComponentModel.CancelEventHandler Validating;
        internal void ValidateFields(CancelEventArgs e)
        {
            // Emit a validating event in each field
            foreach (Field field in mFields)
            {
                field.RaiseValidating(e);
            }
            if (Validating != null)
            {
                Validating(this, e);
            }
        }

        #region Fieldpack Value Methods/Properties

		/// <summary>
		/// This event is raised when the Value of this fieldpack has changed.
		/// </summary>
        public event System.EventHandler ValueChanged;
        public event System.EventHandler DataBindingsUpdated;

        private int mValueCount = 0;

        protected void BeginValueSet()
        {
            // PreviousValue is captured only at the outermost nesting level, so a nested set keeps
            // the value from before the whole operation. A null Value leaves the old PreviousValue
            // in place.
            if (mValueCount == 0)
            {
                if (Value != null)
                {
                    PreviousValue = Value;
                }
            }
            mValueCount++;
        }

        protected void EndValueSet()
        {
            mValueCount--;
        }

        protected bool IsInsideValueSet
        {
            get
            {
                return mValueCount > 0;
            }
        }

		/// <summary>
		/// Stores The Previous Value of the FieldPack
		/// </summary>
        private object mPreviousValue = null;
        public object PreviousValue
        {
            get { return mPreviousValue; }
            set { mPreviousValue = value; }
        }

		/// <summary>
		/// The FieldPack Value. The type of this property can be changed depending of the FieldPack type.
		/// </summary>
        [Bindable(true)]
        public virtual object Value
        {
            get
            {
                return null;  // Actually there are no fields and thus no values in a FieldPack so it has no value.
            }
            set
            {
                // Must be paired with EndValueSet. If an exception is thrown between them, the
                // counter stays raised and field changes are ignored from then on.
                BeginValueSet();

                if (OwnerEditor != null)
                {
                    // The horizontal offset is computed before the layout so that RecalcLayout
                    // places fields at the new scroll position.
                    OwnerEditor.CalculateHorizontalOffset();
                    OwnerEditor.RecalcLayout();
                    // RDW_INVALIDATE | RDW_UPDATENOW
                    Win32Calls.RedrawWindow(OwnerEditor.Handle, IntPtr.Zero, IntPtr.Zero, 257);

                    Field selectedField = OwnerEditor.SelectedField;
                    if (!IsNull)
                    {
                        if (selectedField == null)
                        {
                            OwnerEditor.SelectFirstEditableField();
                        }
                    }
                    else
                    {
                        // Try and set cursor at the same place
                        if ((selectedField != null) && (selectedField.OwnerFieldPack == this))
                        {
                            // Get placeholder fp
                            if (selectedField.OwnerFieldPack.EmptyFieldPack != null)
                            {
                                Field newField = selectedField.OwnerFieldPack.EmptyFieldPack.GetField(0);
                                OwnerEditor.SelectedField = newField;
                            }
                            else
                            {
                                OwnerEditor.SelectFirstEditableField();
                            }
                        }
                    }
                }

                // Listeners run while IsInsideValueSet is still true, so field changes they cause
                // are not sent back into Value.
                if (ValueChanged != null)
                {
                    ValueChanged(this, System.EventArgs.Empty);
                }
                if (DataBindingsUpdated != null)
                {
                    DataBindingsUpdated(this, System.EventArgs.Empty);
                }

                EndValueSet();
            }
        }

		/// <summary>
		/// This event is raised when the FieldPack's Value has changed condition, to signal that values are not allowed beyond the MinValue.
		/// </summary>
        public event System.EventHandler MinValueChanged;
        private object mMinValue = null;
        public virtual object MinValue
        {
            get { return mMinValue; }
            set
            {
                mMinValue = value;
                if (MinValueChanged != null)
                {
                    MinValueChanged(this, EventArgs.Empty);
                }
            }
        }
        
		/// <summary>
		/// This event is raised when the FieldPack's Value has changed condition, to signal that values are not allowed beyond the MaxValue.
		/// </summary>
        public event System.EventHandler MaxValueChanged;
        private object mMaxValue = null;
        public virtual object MaxValue
        {
            get { return mMaxValue; }
            set
            {
                mMaxValue = value;
                if (MaxValueChanged != null)
                {
                    MaxValueChanged(this, EventArgs.Empty);
                }
            }
        }

        public virtual string Text
        {
            get
            {
                // When IsNull is set, NullString is shown regardless of the field contents;
                // otherwise the texts of the fields are joined with no separators.
                if (IsNull)
                {
                    return NullString;
                }
                else
                {
                    string text = "";
                    int i = 0;
                    while (i < Count)
                    {
                        Field field = GetField(i);
                        text += field.Text;
                        i++;
                    }
                    return text;
                }
            }
        }

        private int mUpdateFieldsCalls = 0;

        protected virtual void UpdateFields()
        {
        }

        protected void BeginUpdateFields()
        {
            mUpdateFieldsCalls++;
        }

        protected void EndUpdateFields()
        {
            mUpdateFieldsCalls--;
        }

        protected bool IsInsideUpdateFields
        {
            get
            {
                return mUpdateFieldsCalls > 0;
            }
        }


        #endregion
        #region FieldPack properties
		/// <summary>
		/// Raised when the fieldpack width has changed
		/// </summary>
        public event System.EventHandler FixedWidthChanged;
        
		/// <summary>
		/// Set whether to take the normalized width for this fieldpack edition mode
		/// </summary>
        private bool mFixedWidth = true;
        public bool FixedWidth
        {
            get { return mFixedWidth; }
            set
            {
                mFixedWidth = value;
                // For derived controls to reposition the caret
                if (FixedWidthChanged != null)
                {
                    FixedWidthChanged(this, EventArgs.Empty);
                }
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the FieldPack is enabled.
        /// </summary>
        private bool mEnabled = true;
        public bool Enabled
        {
            get { return mEnabled; }
            set
            {
                mEnabled = value;
                // Repaint editor
                if (OwnerEditor != null)
                {
                    OwnerEditor.Invalidate();
                }
            }
        }
        
        private bool mRealtimeChange = true;
        public bool RealtimeChange
        {
            get { return mRealtimeChange; }
            set { mRealtimeChange = value; }
        }

		/// <summary>
		/// Width of the gap between this fieldpack and the one before.
		/// This value is not used for the first fieldpack.
		/// </summary>
        private int mSeparatorWidth = 10;   // space width between 2 fieldpacks
        public int SeparatorWidth
        {
            get { return mSeparatorWidth; }
            set
            {
                mSeparatorWidth = value;
                // Repaint editor
                if (OwnerEditor != null)
                {
                    OwnerEditor.RecalcLayout();
                }
            }
        }
        
		/// <summary>
		/// If a fieldpack has several fields, this defines the space between each field.
		/// Note that setting this property has an overcall (O(n)).
		/// </summary>
        private int mFieldSeparatorWidth = 1;   // space between fields in a fieldpack
        public int FieldSeparatorWidth
        {
            get { return mFieldSeparatorWidth; }
            set
            {
                mFieldSeparatorWidth = value;
                // Enumerating with foreach goes through FieldPackEnumerator, so each field is
                // reached through GetField.
                foreach (Field field in this)
                {
                    field.SeparatorWidth = mFieldSeparatorWidth;
                }
                // Repaint editor
                if (OwnerEditor != null)
                {
                    OwnerEditor.RecalcLayout();
                }
            }
        }


        public void OnVisualAttributeChanged()
        {
            mOwnerEditor.Refresh();
        }

        private Color mForeColor = Color.Empty;
        private Color mBackColor = Color.Empty;
        private Font mFont = null;

        public virtual Color ForeColor
        {
            get
            {
                // An empty colour, a null font or an empty back colour falls back to the owner
                // editor's value, so reading these before an owner is assigned throws.
                if (mForeColor.IsEmpty)
                {
                    return mOwnerEditor.GetForeColor();
                }
                else
                {
                    return mForeColor;
                }
            }
            set
            {
                mForeColor = value;
                OnVisualAttributeChanged();
            }
        }
        public virtual Color BackColor
        {
            get
            {
                if (mBackColor.IsEmpty)
                {
                    return mOwnerEditor.DrawManager.GetEditorBackColor();
                }
                else
                {
                    return mBackColor;
                }
            }
            set
            {
                mBackColor = value;
                OnVisualAttributeChanged();
            }
        }

        public virtual Font Font
        {
            get
            {
                if (mFont == null)
                {
                    return this.mOwnerEditor.Font;
                }
                else
                {
                    return mFont;
                }
            }
            set
            {
                mFont = value;
                OnVisualAttributeChanged();
                OnFontChanged();
            }
        }

        public event FontChangedEventHandler FontChanged;
        protected void OnFontChanged()
        {
            if (FontChanged != null)
            {
                FontChanged(this, EventArgs.Empty);
            }
        }
        private void OwnerEditor_FontChanged(object sender, EventArgs e)
        {
            OnFontChanged();
        }
        #endregion
        public System.Collections.IEnumerator GetEnumerator()
        {
            return new FieldPackEnumerator(this);
        }

        private Rectangle mRect = Rectangle.Empty;
        public Rectangle CurrentlyDisplayedAtRect
        {
            get { return mRect; }
            set { mRect = value; }
        }

        public virtual void RepositionFields(Graphics graphics, Rectangle availableRect)
        {
            // Grows the caller's copy by one pixel so the pack's recorded rectangle reaches the
            // bottom row; the caller's Rectangle is a struct and is not changed.
            availableRect.Height += 1;
            // Vertical centering uses the editor's full client height, not availableRect's height,
            // so every pack lines up on the same baseline. Example: client height 21 and font
            // height 14 give dy 7, y = 3 + Top, then bumped to 4 + Top because dy is odd.
            int dy = OwnerEditor.ClientSize.Height - this.Font.Height;
            int y = (dy / 2) + availableRect.Top;	// center each field in the current editor
            if (((dy % 2) == 1))
            {
                y++;
            }
            int separatorWidth = 0;
            int x = availableRect.Left;
            foreach (Field field in this)
            {
                Size size = field.GetSize(graphics);
                Rectangle rect = new Rectangle(x, y, size.Width, size.Height - 0);
                // Zero-width fields still get a rectangle, so hit testing and drawing see an empty
                // area, but they add no width and no separator to x.
                if (size.Width > 0)
                {
                    separatorWidth = field.SeparatorWidth;
                    field.CurrentlyDisplayedAtRect = rect;
                    x += size.Width + separatorWidth;
                }
                else
                {
                    field.CurrentlyDisplayedAtRect = rect;
                }
            }
            // The trailing separator added after the last visible field is taken back off.
            // Example: Left 0, fields 20 and 30 wide with separator 1 give x = 52 and a width of
            // 51. With no visible fields the width is negative by nothing, since x equals Left and
            // separatorWidth stays 0.
            CurrentlyDisplayedAtRect = new Rectangle(availableRect.Left, availableRect.Top, x - availableRect.Left - separatorWidth,availableRect.Height);

        }
        private void DrawField(Graphics graphics, Field field, ref int previousSeparatorWidth)
        {
            Rectangle rect = field.CurrentlyDisplayedAtRect;

            ////////// highlight 
            if (rect.Width > 0)
            {
                System.Drawing.Brush brush = new System.Drawing.SolidBrush(((InEditionWithDropDown == true) && (OwnerEditor.HighlightPackWhenDroppedDown == true) ? SystemColors.Highlight : field.BackColor));
                try
                {
                    // The fill widens to the left by the previous field's separator so the gap
                    // before the field takes its colour, and it runs the full client height from
                    // the top instead of only the text rectangle.
                    graphics.FillRectangle(brush, mOwnerEditor.ToScreen(new Rectangle(rect.Left - (previousSeparatorWidth==0 ? 0 : previousSeparatorWidth), 0, rect.Width + previousSeparatorWidth, OwnerEditor.ClientSize.Height)));
                }
                finally
                {
                    if (brush != null)
                        brush.Dispose();
                }

                // The field is drawn highlighted when it is selected while the editor has focus,
                // or when the whole pack is open in a highlighted dropdown.
                field.Draw(graphics, rect, (((field.Selected) && (OwnerEditor.Focused)) || ((InEditionWithDropDown) && (OwnerEditor.HighlightPackWhenDroppedDown))));
                // Only fields that are actually drawn pass their separator on; zero-width fields
                // leave the previous width as it was.
                previousSeparatorWidth = field.SeparatorWidth;
            }
        }

        public virtual void Draw(Graphics graphics)
        {
            int previousSeparatorWidth = 0;

            // Draw all unselected fields
            Field mSelectedField = null;
            // Records the separator width that came before the selected field, so the field is
            // drawn later at the same place and with the same leading gap as in order.
            int mSelectedFieldPreviousSeparatorWidth = 0;
            foreach (Field field in this)
            {
                if (field.Selected == true)
                {
                    mSelectedField = field;	// Store selected field for drawing at the end
                    mSelectedFieldPreviousSeparatorWidth = previousSeparatorWidth;
                    // The next field's leading gap must still follow the selected field even
                    // though its drawing is put off.
                    previousSeparatorWidth = field.SeparatorWidth;
                }
                else
                {
                    DrawField(graphics, field, ref previousSeparatorWidth);
                }
            }
            // Draw selected field over all others
            if (mSelectedField != null)
            {
                // The selected field is drawn last so that its highlight and leading gap paint
                // over its neighbours.
                DrawField(graphics, mSelectedField, ref mSelectedFieldPreviousSeparatorWidth);
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                // Bindings are cleared only on explicit disposal, not during finalization.
                if (dataBindings != null)
                {
                    dataBindings.Clear();
                }
            }
            base.Dispose(disposing);
        }

		/// <summary>
		/// Returns user control for displaying a DropDown Editor window. Override to provide a custom user control
		/// </summary>
		/// <returns></returns>
        public virtual IDropDownContent GetDropDownContent()
        {
            return null;
        }

        public virtual void GoHome()
        {
        }

        private class FieldPackEnumerator : System.Collections.IEnumerator
        {
            private FieldPack mFieldPack;
            private int mPosition = -1;

            public FieldPackEnumerator(FieldPack fieldPack)
            {
                mFieldPack = fieldPack;
            }

            public bool MoveNext()
            {
                mPosition++;
                // The count is read on every step, so fields added during enumeration are included
                // and fields removed make it end sooner.
                return mPosition < mFieldPack.Count;
            }

            public void Reset()
            {
                mPosition = -1;
            }

            public object Current
            {
                get { return mFieldPack.GetField(mPosition); }
            }
        }
    }
}
