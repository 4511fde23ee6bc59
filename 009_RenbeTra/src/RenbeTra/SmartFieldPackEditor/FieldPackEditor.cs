using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;

namespace RenbeTra.SmartFieldPackEditor
{
	/// <summary>
	/// Control that shows a row of field packs and edits their fields with the keyboard, the mouse
	/// and the wheel. The drop-down and up-down buttons sit in an ExtremityButtonPack at index 0,
	/// on the right; the other packs follow from the left, a pack without value showing its
	/// EmptyFieldPack (NullString) instead.
	/// </summary>
	public class FieldPackEditor : Control, ISupportInitialize
	{
		#region Types
		public enum TabKeyNavigationModes
		{
			/// <summary>Tab leaves the control.</summary>
			TabKeyNavigationDisabled,
			/// <summary>Tab moves to the next field, and leaves the control after the last one.</summary>
			NavigationThroughTextField,
			/// <summary>As NavigationThroughTextField, the pack being validated before Tab moves on.</summary>
			ValidatedFields
		}

		public enum CheckBoxModes
		{
			/// <summary>Unchecking disables the value.</summary>
			Disable,
			/// <summary>Unchecking sets the value to null.</summary>
			Nullify
		}
		#endregion

		#region Members
		private ArrayList fieldPacks = new ArrayList();
		private Field selectedField = null;
		private Field mouseField = null;
		private Field hoverField = null;
		private CustomDrawManager drawManager = null;
		private CultureInfo cultureInfo = null;
		private Size offset = Size.Empty;
		private int horizontalOffset = 0;
		private int updateCount = 0;
		private int initCount = 0;
		private bool showDropDown = false;
		private bool showUpDown = false;
		private bool showCheckBox = false;
		private ExtremityButtonPack buttonPack = null;
		private DropDownButtonField dropDownButton = null;
		private UpDownButtonField upDownButton = null;
		private DropDownContainer dropDownContainer = null;
		private FieldPack dropDownPack = null;
		private BorderStyle borderStyle = BorderStyle.Fixed3D;
		private Color disabledForeColor = SystemColors.GrayText;
		private Color readonlyForeColor = SystemColors.GrayText;
		private bool highlightPackWhenDroppedDown = false;
		private bool jumpToNextFieldOnEdition = false;
		private TabKeyNavigationModes tabKeyNavigationMode = TabKeyNavigationModes.TabKeyNavigationDisabled;

		public event EventHandler<FieldAddedEventArgs> FieldAdded;
		public event EventHandler<FieldPackRemovingEventArgs> FieldPackRemoving;
		public event EventHandler<DropDownEventArgs> DropDown;
		public event EventHandler<DropDownEventArgs> CloseUp;
		#endregion

		public FieldPackEditor()
		{
			SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.UserPaint | ControlStyles.ResizeRedraw | ControlStyles.Selectable, true);
			SetStyle(Licensing.Helpers.DoubleBufferStyle, true);
			base.BackColor = SystemColors.Window;
			DrawManager = new CustomDrawManager();
		}

		#region Properties
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public CustomDrawManager DrawManager
		{
			get { return drawManager; }
			set
			{
				drawManager = value;
				drawManager.Editor = this;
				Invalidate();
			}
		}

		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public CultureInfo CultureInfo
		{
			get { return cultureInfo == null ? CultureInfo.CurrentCulture : cultureInfo; }
			set
			{
				cultureInfo = value;
				// The date packs build their fields from the culture's patterns: build them again.
				BeginUpdate();
				foreach (FieldPack pack in fieldPacks)
				{
					DateTimePack.DateTimeFieldPack datePack = pack as DateTimePack.DateTimeFieldPack;
					if (datePack != null)
						datePack.CustomFormat = datePack.CustomFormat;
				}
				EndUpdate();
			}
		}

		[Category("Appearance"), DefaultValue(BorderStyle.Fixed3D)]
		public BorderStyle BorderStyle
		{
			get { return borderStyle; }
			set
			{
				if (borderStyle != value)
				{
					borderStyle = value;
					if (IsHandleCreated)
						RecreateHandle();
					RecalcLayout();
				}
			}
		}

		protected override CreateParams CreateParams
		{
			get
			{
				CreateParams cp = base.CreateParams;
				if (borderStyle == BorderStyle.Fixed3D)
					cp.ExStyle |= Win32Calls.WS_EX_CLIENTEDGE;
				else if (borderStyle == BorderStyle.FixedSingle)
					cp.Style |= Win32Calls.WS_BORDER;
				return cp;
			}
		}

		/// <summary>Offset of the first field from the left and top of the client area.</summary>
		[Category("Appearance")]
		public Size Offset
		{
			get { return offset; }
			set
			{
				offset = value;
				RecalcLayout();
			}
		}

		[Category("Appearance"), DefaultValue(false)]
		public bool HighlightPackWhenDroppedDown
		{
			get { return highlightPackWhenDroppedDown; }
			set { highlightPackWhenDroppedDown = value; }
		}

		/// <summary>When a field is filled by typing, the next field is selected.</summary>
		[Category("Behavior"), DefaultValue(false)]
		public bool JumpToNextFieldOnEdition
		{
			get { return jumpToNextFieldOnEdition; }
			set { jumpToNextFieldOnEdition = value; }
		}

		[Category("Behavior"), DefaultValue(TabKeyNavigationModes.TabKeyNavigationDisabled)]
		public TabKeyNavigationModes TabKeyNavigationMode
		{
			get { return tabKeyNavigationMode; }
			set { tabKeyNavigationMode = value; }
		}

		[Category("Appearance")]
		public Color DisabledForeColor
		{
			get { return disabledForeColor; }
			set { disabledForeColor = value; Invalidate(); }
		}

		[Category("Appearance")]
		public Color ReadonlyForeColor
		{
			get { return readonlyForeColor; }
			set { readonlyForeColor = value; Invalidate(); }
		}

		[Category("Appearance"), DefaultValue(false)]
		public virtual bool ShowDropDown
		{
			get { return showDropDown; }
			set
			{
				if (showDropDown == value)
					return;
				showDropDown = value;
				UpdateButtons();
			}
		}

		[Category("Appearance"), DefaultValue(false)]
		public virtual bool ShowUpDown
		{
			get { return showUpDown; }
			set
			{
				if (showUpDown == value)
					return;
				showUpDown = value;
				UpdateButtons();
			}
		}

		/// <summary>The editors insert and remove their check box pack themselves.</summary>
		[Category("Appearance"), DefaultValue(false)]
		public virtual bool ShowCheckBox
		{
			get { return showCheckBox; }
			set
			{
				showCheckBox = value;
				RecalcLayout();
			}
		}

		[Browsable(false)]
		public int Count
		{
			get { return fieldPacks.Count; }
		}

		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Field SelectedField
		{
			get { return selectedField; }
			set
			{
				if (selectedField == value)
					return;
				Field old = selectedField;
				selectedField = null;
				if (old != null)
					old.OnDeselect();
				selectedField = value;
				if (selectedField != null)
					selectedField.OnSelect();
				CalculateHorizontalOffset();
				Invalidate();
			}
		}

		[Browsable(false)]
		public bool IsRightToLeft
		{
			get { return RightToLeft == RightToLeft.Yes; }
		}

		[Browsable(false)]
		public bool IsDropDownOpen
		{
			get { return dropDownContainer != null; }
		}

		/// <summary>Height that shows one line of the font inside the border.</summary>
		[Browsable(false)]
		public int PreferredHeight
		{
			get
			{
				if (borderStyle == BorderStyle.None)
					return Font.Height + 2;
				if (borderStyle == BorderStyle.FixedSingle)
					return Font.Height + 5;
				return Font.Height + 7;
			}
		}

		protected override Size DefaultSize
		{
			get { return new Size(120, PreferredHeight); }
		}
		#endregion

		#region Field packs
		public void AddFieldPack(FieldPack fieldPack)
		{
			fieldPack.Index = fieldPacks.Add(fieldPack);
			fieldPack.OwnerEditor = this;
			RecalcLayout();
		}

		public void InsertFieldPack(FieldPack fieldPack, int index)
		{
			fieldPacks.Insert(index, fieldPack);
			ReindexFieldPacks();
			fieldPack.OwnerEditor = this;
			RecalcLayout();
		}

		public void RemoveFieldPack(int index)
		{
			if (index < 0 || index >= fieldPacks.Count)
				return;
			FieldPack fieldPack = (FieldPack)fieldPacks[index];
			if (FieldPackRemoving != null)
				FieldPackRemoving(this, new FieldPackRemovingEventArgs(fieldPack));
			if (selectedField != null && (selectedField.OwnerFieldPack == fieldPack || selectedField.OwnerFieldPack == fieldPack.EmptyFieldPack))
				SelectedField = null;
			fieldPacks.RemoveAt(index);
			ReindexFieldPacks();
			RecalcLayout();
		}

		private void ReindexFieldPacks()
		{
			for (int i = 0; i < fieldPacks.Count; i++)
				((FieldPack)fieldPacks[i]).Index = i;
		}

		/// <summary>The pack at the index, or null.</summary>
		public FieldPack GetFieldPack(int index)
		{
			if (index < 0 || index >= fieldPacks.Count)
				return null;
			return (FieldPack)fieldPacks[index];
		}

		/// <summary>The first pack with that name, or null.</summary>
		public FieldPack GetFieldPack(string name)
		{
			foreach (FieldPack fieldPack in fieldPacks)
				if (fieldPack.Name == name)
					return fieldPack;
			return null;
		}

		/// <summary>Called by a pack that drops its fields: its selected field goes.</summary>
		public void ClearField(FieldPack fieldPack)
		{
			if (selectedField != null && selectedField.OwnerFieldPack == fieldPack)
				selectedField = null;
			if (mouseField != null && mouseField.OwnerFieldPack == fieldPack)
				mouseField = null;
			if (hoverField != null && hoverField.OwnerFieldPack == fieldPack)
				hoverField = null;
		}

		protected internal virtual void OnFieldAdded(FieldAddedEventArgs e)
		{
			if (FieldAdded != null)
				FieldAdded(this, e);
			RecalcLayout();
		}

		/// <summary>The pack drawn in place of the given one: its EmptyFieldPack while it has no value.</summary>
		private FieldPack DisplayedPack(FieldPack fieldPack)
		{
			if (fieldPack.IsValued && fieldPack.IsNull)
				return fieldPack.EmptyFieldPack;
			return fieldPack;
		}

		/// <summary>The packs as drawn, the buttons pack excepted.</summary>
		private ArrayList DisplayedPacks()
		{
			ArrayList packs = new ArrayList();
			foreach (FieldPack fieldPack in fieldPacks)
				if (fieldPack.Visible && !(fieldPack is ExtremityButtonPack))
					packs.Add(DisplayedPack(fieldPack));
			return packs;
		}

		/// <summary>The fields that can be selected, in order.</summary>
		private ArrayList SelectableFields()
		{
			ArrayList fields = new ArrayList();
			foreach (FieldPack fieldPack in DisplayedPacks())
				if (fieldPack.Enabled || fieldPack is CheckBoxFieldPack)
					foreach (Field field in fieldPack)
						if (field.Selectable)
							fields.Add(field);
			return fields;
		}

		public void SelectFirstEditableField()
		{
			ArrayList fields = SelectableFields();
			SelectedField = fields.Count > 0 ? (Field)fields[0] : null;
		}

		/// <summary>Selects the next (or previous) field; false when there is none.</summary>
		protected bool SelectNextField(bool forward)
		{
			ArrayList fields = SelectableFields();
			int i = fields.IndexOf(selectedField);
			i = forward ? i + 1 : (i < 0 ? fields.Count - 1 : i - 1);
			if (i < 0 || i >= fields.Count)
				return false;
			SelectedField = (Field)fields[i];
			return true;
		}

		/// <summary>Ends the typing in the selected field, so its value is set.</summary>
		public void CommitChanges()
		{
			if (selectedField != null && selectedField.EditionInProgress)
				selectedField.EditionInProgress = false;
		}

		public virtual string GetText()
		{
			string text = "";
			foreach (FieldPack fieldPack in fieldPacks)
				if (fieldPack.Visible && !(fieldPack is ExtremityButtonPack) && !(fieldPack is CheckBoxFieldPack))
					text += fieldPack.Text;
			return text;
		}
		#endregion

		#region Buttons
		private void UpdateButtons()
		{
			BeginUpdate();
			if (buttonPack == null && (showDropDown || showUpDown))
			{
				buttonPack = new ExtremityButtonPack();
				InsertFieldPack(buttonPack, 0);
			}
			if (buttonPack != null)
			{
				while (buttonPack.Count > 0)
					buttonPack.RemoveField(0);
				dropDownButton = null;
				upDownButton = null;
				if (showDropDown)
					buttonPack.AddField(dropDownButton = new DropDownButtonField());
				if (showUpDown)
					buttonPack.AddField(upDownButton = new UpDownButtonField());
				if (!showDropDown && !showUpDown)
				{
					RemoveFieldPack(buttonPack.Index);
					buttonPack = null;
				}
			}
			EndUpdate();
		}

		public void DrawButton(Graphics graphics, Rectangle rect, bool pressed, bool focused, bool enabled, bool clickable)
		{
			drawManager.DrawButton(graphics, rect, pressed, focused, enabled, clickable);
		}

		public void DrawUpDownButton(Graphics graphics, Rectangle rect, UpDownButtonField.ButtonID pushedButton, UpDownButtonField.ButtonID overButton, bool enabled, bool clickable)
		{
			drawManager.DrawUpDownButton(graphics, rect, pushedButton, overButton, enabled, clickable);
		}

		public void DrawCheckBox(CheckboxField field, Graphics graphics, Rectangle rect, bool pressed, bool mouseOn, bool selected)
		{
			drawManager.DrawCheckbox(graphics, rect, pressed, mouseOn, selected, field.Checked);
		}
		#endregion

		#region Drop-down
		/// <summary>The pack the drop-down edits: the selected one when it can, else the first that can.</summary>
		private FieldPack GetDropDownPack()
		{
			if (selectedField != null)
			{
				FieldPack fieldPack = selectedField.OwnerFieldPack;
				if (fieldPack is EmptyFieldPack)
					fieldPack = ((EmptyFieldPack)fieldPack).ParentFieldPack;
				if (fieldPack.CanBeEditedWithDropDown)
					return fieldPack;
			}
			foreach (FieldPack fieldPack in fieldPacks)
				if (fieldPack.CanBeEditedWithDropDown && fieldPack.Enabled)
					return fieldPack;
			return null;
		}

		/// <summary>Opens the drop-down of the pack being edited.</summary>
		public void OpenDropDown()
		{
			if (dropDownContainer != null || dropDownButton == null || !Enabled)
				return;
			FieldPack fieldPack = GetDropDownPack();
			if (fieldPack == null)
				return;
			CommitChanges();
			IDropDownContent content = fieldPack.GetDropDownContent();
			if (content == null)
				return;
			InitDropDownContent(content);
			content.Editor = this;
			content.Value = fieldPack.Value;

			DropDownContainer container = new DropDownContainer(dropDownButton);
			dropDownContainer = container;
			dropDownPack = fieldPack;
			container.SetContent(content);
			container.MustBeClosed += new DropDownContainer.MustBeClosedEventHandler(OnDropDownMustBeClosed);
			fieldPack.InEditionWithDropDown = true;
			OnDropDown(new DropDownEventArgs(container));
			container.Show();
			Invalidate();
		}

		private void OnDropDownMustBeClosed(object sender, ControlStateEventArgs e)
		{
			CloseDropDown(e.ToBeValidated);
			if (!e.ReasonLostFocus && CanFocus)
				Focus();
		}

		/// <summary>Closes the drop-down; validate sets the pack to the drop-down's value.</summary>
		public void CloseDropDown(bool validate)
		{
			DropDownContainer container = dropDownContainer;
			if (container == null)
				return;
			FieldPack fieldPack = dropDownPack;
			dropDownContainer = null;
			dropDownPack = null;
			container.CancelMessageHook();
			if (validate && container.DropDownContent != null)
				fieldPack.Value = container.DropDownContent.Value;
			fieldPack.InEditionWithDropDown = false;
			container.Hide();
			OnCloseUp(new DropDownEventArgs(container));
			container.SetContent(null);
			container.Dispose();
			Invalidate();
		}

		/// <summary>Sets up the drop-down content before it is shown.</summary>
		public virtual void InitDropDownContent(IDropDownContent content)
		{
		}

		protected virtual void OnDropDown(DropDownEventArgs eventargs)
		{
			if (DropDown != null)
				DropDown(this, eventargs);
		}

		protected virtual void OnCloseUp(DropDownEventArgs eventargs)
		{
			if (CloseUp != null)
				CloseUp(this, eventargs);
		}
		#endregion

		#region Layout
		public void BeginUpdate()
		{
			updateCount++;
		}

		public void EndUpdate()
		{
			if (updateCount > 0)
				updateCount--;
			if (updateCount == 0)
				RecalcLayout();
		}

		public virtual void BeginInit()
		{
			initCount++;
			BeginUpdate();
		}

		public virtual void EndInit()
		{
			if (initCount > 0)
				initCount--;
			EndUpdate();
		}

		public void RecalcLayout()
		{
			if (updateCount > 0)
				return;
			if (IsHandleCreated)
			{
				using (Graphics g = CreateGraphics())
					RepositionFields(g);
			}
			else
			{
				using (Bitmap bmp = new Bitmap(1, 1))
				using (Graphics g = Graphics.FromImage(bmp))
					RepositionFields(g);
			}
			Invalidate();
		}

		/// <summary>Area left to the packs once the buttons have their place.</summary>
		private Rectangle TextArea
		{
			get
			{
				Rectangle area = ClientRectangle;
				if (buttonPack != null)
					area.Width -= buttonPack.CurrentlyDisplayedAtRect.Width;
				return area;
			}
		}

		public void RepositionFields(Graphics graphics)
		{
			Rectangle client = ClientRectangle;
			if (buttonPack != null)
				buttonPack.RepositionFields(graphics, client);
			Rectangle area = TextArea;
			int x = area.Left + offset.Width;
			int y = area.Top + offset.Height;
			bool first = true;
			foreach (FieldPack fieldPack in DisplayedPacks())
			{
				if (!first)
					x += fieldPack.SeparatorWidth;
				first = false;
				int left = fieldPack.Anchored ? x : x - horizontalOffset;
				fieldPack.RepositionFields(graphics, new Rectangle(left, y, Math.Max(0, area.Right - left), area.Height - offset.Height));
				x += fieldPack.CurrentlyDisplayedAtRect.Width;
			}
		}

		/// <summary>Scrolls so that the selected field is in view.</summary>
		public void CalculateHorizontalOffset()
		{
			if (selectedField == null || selectedField.OwnerFieldPack == null || selectedField.OwnerFieldPack.Anchored)
				return;
			Rectangle area = TextArea;
			Rectangle rect = selectedField.CurrentlyDisplayedAtRect;
			int newOffset = horizontalOffset;
			if (rect.Right > area.Right)
				newOffset += rect.Right - area.Right;
			else if (rect.Left < area.Left + offset.Width)
				newOffset -= area.Left + offset.Width - rect.Left;
			newOffset = Math.Max(0, newOffset);
			if (newOffset != horizontalOffset)
			{
				horizontalOffset = newOffset;
				RecalcLayout();
			}
		}

		public Rectangle TransformRectangleIfRTL(Rectangle rect)
		{
			if (!IsRightToLeft)
				return rect;
			return new Rectangle(ClientSize.Width - rect.Right, rect.Top, rect.Width, rect.Height);
		}

		/// <summary>Client rectangle where a field rectangle is drawn.</summary>
		public Rectangle ToScreen(Rectangle rect)
		{
			return TransformRectangleIfRTL(rect);
		}

		public Rectangle GetRect(Rectangle rect)
		{
			return TransformRectangleIfRTL(rect);
		}

		/// <summary>The field under the point (client coordinates), or null.</summary>
		public Field HitTest(Point point)
		{
			if (buttonPack != null)
				foreach (Field field in buttonPack)
					if (GetRect(new Rectangle(field.CurrentlyDisplayedAtRect.Left, 0, field.CurrentlyDisplayedAtRect.Width, ClientSize.Height)).Contains(point))
						return field;
			foreach (FieldPack fieldPack in DisplayedPacks())
				foreach (Field field in fieldPack)
				{
					Rectangle rect = field.CurrentlyDisplayedAtRect;
					if (rect.Width > 0 && GetRect(new Rectangle(rect.Left, 0, rect.Width + field.SeparatorWidth, ClientSize.Height)).Contains(point))
						return field;
				}
			return null;
		}

		protected override void OnSizeChanged(EventArgs e)
		{
			base.OnSizeChanged(e);
			RecalcLayout();
		}

		protected override void OnFontChanged(EventArgs e)
		{
			base.OnFontChanged(e);
			RecalcLayout();
		}

		protected override void OnHandleCreated(EventArgs e)
		{
			base.OnHandleCreated(e);
			RecalcLayout();
		}

		protected override void OnRightToLeftChanged(EventArgs e)
		{
			base.OnRightToLeftChanged(e);
			RecalcLayout();
		}
		#endregion

		#region Painting
		public Color GetForeColor()
		{
			return Enabled ? ForeColor : DisabledForeColor;
		}

		public Color GetBackColor()
		{
			return Enabled ? BackColor : SystemColors.Control;
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			using (Brush brush = new SolidBrush(drawManager.GetEditorBackColor()))
				e.Graphics.FillRectangle(brush, ClientRectangle);
			Rectangle area = TransformRectangleIfRTL(TextArea);
			e.Graphics.SetClip(area);
			foreach (FieldPack fieldPack in DisplayedPacks())
				fieldPack.Draw(e.Graphics);
			e.Graphics.ResetClip();
			if (buttonPack != null)
				buttonPack.Draw(e.Graphics);
			base.OnPaint(e);
		}

		protected override void WndProc(ref Message m)
		{
			if (m.Msg == 0x85 /*WM_NCPAINT*/ && borderStyle != BorderStyle.None)
			{
				IntPtr hdc = Win32Calls.GetWindowDC(m.HWnd);
				if (hdc != IntPtr.Zero)
				{
					bool drawn;
					using (Graphics g = Graphics.FromHdc(hdc))
						drawn = drawManager.DrawNonClientArea(this, g, new Rectangle(0, 0, Width, Height));
					Win32Calls.ReleaseDC(m.HWnd, hdc);
					if (drawn)
						return;
				}
			}
			base.WndProc(ref m);
		}

		protected override void OnEnabledChanged(EventArgs e)
		{
			base.OnEnabledChanged(e);
			Invalidate();
		}
		#endregion

		#region Focus and validation
		protected override void OnGotFocus(EventArgs e)
		{
			base.OnGotFocus(e);
			if (selectedField == null)
				SelectFirstEditableField();
			Invalidate();
		}

		protected override void OnLostFocus(EventArgs e)
		{
			base.OnLostFocus(e);
			Invalidate();
		}

		protected override void OnValidating(CancelEventArgs e)
		{
			CommitChanges();
			foreach (FieldPack fieldPack in fieldPacks)
			{
				fieldPack.ValidateFields(e);
				if (e.Cancel)
					break;
			}
			base.OnValidating(e);
		}
		#endregion

		#region Keyboard
		protected override bool IsInputKey(Keys keyData)
		{
			switch (keyData & Keys.KeyCode)
			{
				case Keys.Left:
				case Keys.Right:
				case Keys.Up:
				case Keys.Down:
				case Keys.Home:
				case Keys.End:
				case Keys.Delete:
				case Keys.Back:
					return true;
			}
			return base.IsInputKey(keyData);
		}

		protected override bool ProcessDialogKey(Keys keyData)
		{
			if ((keyData & Keys.KeyCode) == Keys.Tab && (keyData & (Keys.Control | Keys.Alt)) == 0
				&& tabKeyNavigationMode != TabKeyNavigationModes.TabKeyNavigationDisabled)
			{
				bool forward = (keyData & Keys.Shift) == 0;
				if (tabKeyNavigationMode == TabKeyNavigationModes.ValidatedFields && selectedField != null)
				{
					CommitChanges();
					CancelEventArgs e = new CancelEventArgs();
					selectedField.OwnerFieldPack.ValidateFields(e);
					if (e.Cancel)
						return true;
				}
				CommitChanges();
				if (SelectNextField(forward))
					return true;
			}
			return base.ProcessDialogKey(keyData);
		}

		/// <summary>
		/// A key typed on the NullString of an empty pack gives the pack back its previous value and
		/// selects its first field.
		/// </summary>
		private bool RestoreEmptyPack()
		{
			if (selectedField == null || !(selectedField.OwnerFieldPack is EmptyFieldPack))
				return false;
			FieldPack fieldPack = ((EmptyFieldPack)selectedField.OwnerFieldPack).ParentFieldPack;
			if (!fieldPack.Enabled)
				return false;
			SelectedField = null;
			fieldPack.Value = fieldPack.PreviousValue;
			if (fieldPack.IsNull)
				return false;
			foreach (Field field in fieldPack)
				if (field.Selectable)
				{
					SelectedField = field;
					return true;
				}
			return true;
		}

		protected override void OnKeyDown(KeyEventArgs e)
		{
			base.OnKeyDown(e);
			if (e.Handled || !Enabled)
				return;

			if (showDropDown && (e.KeyCode == Keys.F4 || (e.Alt && (e.KeyCode == Keys.Down || e.KeyCode == Keys.Up))))
			{
				if (IsDropDownOpen)
					CloseDropDown(true);
				else
					OpenDropDown();
				e.Handled = true;
				return;
			}
			if (selectedField == null)
				return;

			FieldPack fieldPack = selectedField.OwnerFieldPack;
			switch (e.KeyCode)
			{
				case Keys.Left:
				case Keys.Right:
					CommitChanges();
					SelectNextField((e.KeyCode == Keys.Right) != IsRightToLeft);
					e.Handled = true;
					break;
				case Keys.Delete:
				case Keys.Back:
					FieldPack valuePack = fieldPack is EmptyFieldPack ? ((EmptyFieldPack)fieldPack).ParentFieldPack : fieldPack;
					if ((e.KeyCode == Keys.Delete && valuePack.AcceptsDeleteKey) || (e.KeyCode == Keys.Back && valuePack.AcceptsBackSpaceKey))
					{
						if (!valuePack.IsNull && valuePack.Enabled)
						{
							selectedField.EditionInProgress = false;
							valuePack.Value = null;
							Invalidate();
						}
					}
					e.Handled = true;
					break;
				case Keys.Up:
				case Keys.Down:
				case Keys.Home:
				case Keys.End:
				case Keys.Add:
				case Keys.Subtract:
					if (fieldPack is EmptyFieldPack)
					{
						RestoreEmptyPack();
						e.Handled = true;
						break;
					}
					if (fieldPack.Enabled)
						fieldPack.OnKeyDown(e);
					Invalidate();
					e.Handled = true;
					break;
			}
		}

		protected override void OnKeyPress(KeyPressEventArgs e)
		{
			base.OnKeyPress(e);
			if (e.Handled || !Enabled || selectedField == null || Char.IsControl(e.KeyChar))
				return;

			if (selectedField.OwnerFieldPack is EmptyFieldPack && !RestoreEmptyPack())
				return;
			Field field = selectedField;
			if (field == null || !field.OwnerFieldPack.Enabled)
				return;

			if (!field.ReadOnly && field.Typeable && field.IsValidChar(e.KeyChar))
			{
				bool outOfEdition;
				field.OnKeyPress(e, out outOfEdition);
				if (outOfEdition && jumpToNextFieldOnEdition && selectedField == field)
					SelectNextField(true);
			}
			else if (field.EditionInProgress)
			{
				// A separator typed after some digits ends the field and goes to the next one.
				CommitChanges();
				SelectNextField(true);
			}
			e.Handled = true;
			Invalidate();
		}
		#endregion

		#region Mouse
		protected override void OnMouseDown(MouseEventArgs e)
		{
			base.OnMouseDown(e);
			if (!Enabled)
				return;
			if (CanFocus && !Focused)
				Focus();
			Field field = HitTest(e.Location);
			if (field == null)
				return;
			if (field.Actionable)
			{
				mouseField = field;
				field.OnMouseDown(e);
			}
			else
			{
				if (field.Selectable)
				{
					if (field.OwnerFieldPack.Enabled || field is CheckboxField)
						SelectedField = field;
				}
				field.OnMouseDown(e);
			}
		}

		protected override void OnMouseMove(MouseEventArgs e)
		{
			base.OnMouseMove(e);
			if (mouseField != null && Capture)
			{
				mouseField.OnMouseMove(e);
				return;
			}
			Field field = HitTest(e.Location);
			if (field != hoverField)
			{
				if (hoverField != null)
					hoverField.OnMouseLeave(EventArgs.Empty);
				hoverField = field;
				if (field != null)
					field.OnMouseEnter(EventArgs.Empty);
			}
			if (field != null)
				field.OnMouseMove(e);
		}

		protected override void OnMouseUp(MouseEventArgs e)
		{
			base.OnMouseUp(e);
			Field field = mouseField != null ? mouseField : HitTest(e.Location);
			mouseField = null;
			if (field != null)
				field.OnMouseUp(e);
		}

		protected override void OnMouseLeave(EventArgs e)
		{
			base.OnMouseLeave(e);
			if (hoverField != null)
				hoverField.OnMouseLeave(e);
			hoverField = null;
		}

		protected override void OnMouseWheel(MouseEventArgs e)
		{
			base.OnMouseWheel(e);
			if (!Enabled || selectedField == null)
				return;
			FieldPack fieldPack = selectedField.OwnerFieldPack;
			if (fieldPack is EmptyFieldPack)
				RestoreEmptyPack();
			else if (fieldPack.Enabled && !selectedField.ReadOnly)
				fieldPack.OnMouseWheel(e);
			Invalidate();
		}
		#endregion

		protected override void Dispose(bool disposing)
		{
			if (disposing)
				CloseDropDown(false);
			base.Dispose(disposing);
		}
	}
}
