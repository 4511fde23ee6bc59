using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using System.Security.Permissions;
using Licensing;


namespace RenbeTra.SmartFieldPackEditor
{
	/// <summary>
	/// A generic container for popup window.
	/// </summary>
	public class DropDownContainer : System.Windows.Forms.Form, IMessageHook
	{
		#region Definitions
		internal delegate void MustBeClosedEventHandler(object sender, ControlStateEventArgs e);

		private enum ResizeArea
		{
			None = 0,
			VerticalEdge = 1,
			BottomLeftCorner = 2,
			TopLeftCorner = 3
		}

		private const uint WM_KILLFOCUS = 0x0008;
		#endregion

		#region Class variables
		/// <summary>Reference to a delegate to call when focus is lost between the content of the drop-down one and others controls</summary>
		private MustBeClosedEventHandler mustBeClosedEventHandler;
		/// <summary>Content to put in the drop down</summary>
		private IDropDownContent content = null;
		private MessageHook hookedMessages;
		private ResizeArea overSizingGrip;
		// When true, The container is resizable, with a sizing grip (triangle in lower/lower right corner)
		private bool resizable = false;
		public static readonly int ResizeGripHeight;
		public static readonly Size MinSize;
		/// <summary>true if the container must be resizable from the top. Otherwise the container will be resized from the bottom</summary>
		private bool resizeTop = false;
		/// <summary>A reference to the drop down button that own the container. Readonly</summary>
		private DropDownButtonField parentField;
		/// <summary>to check the case when content roll back to the conateiner abort directly the modal loop</summary>
		private bool mustBeClosedTreatmentInProgress = false;
		/// <summary>Cache the ResizeGrip image for performance</summary>
		private Bitmap resizeGripBmp;
		#endregion

		#region Constructors
		/// <summary>
		/// Computed once from system metrics, so the grip size and minimum size follow the scroll
		/// bar dimensions of the current display settings.
		/// </summary>
		static DropDownContainer()
		{
			ResizeGripHeight = SystemInformation.HorizontalScrollBarHeight;
			// Minimum size is four scroll bar widths by four scroll bar heights; OnMouseMove
			// clamps resizing to it.
			MinSize = new Size(4 * SystemInformation.VerticalScrollBarWidth, 4 * SystemInformation.HorizontalScrollBarHeight);
		}

		private Point resizingAnchorPoint = Point.Empty;
		public DropDownContainer(DropDownButtonField parentField)
		{
			this.parentField = parentField;
			this.FormBorderStyle = FormBorderStyle.None;
			this.StartPosition = FormStartPosition.Manual;
			this.ShowInTaskbar = false;
			this.ControlBox = false;
			this.MinimizeBox = false;
			this.MaximizeBox = false;
			// To optimize drawing, and avoid flickering
			this.SetStyle(Helpers.DoubleBufferStyle, true);
			this.SetStyle(ControlStyles.ResizeRedraw, false);
			this.SetStyle(ControlStyles.UserMouse, true);
			// The hook stays inactive until SetContent switches IsHooking on; OnVisibleChanged
			// switches it off again when the window is hidden.
			this.hookedMessages = new MessageHook(this, this);
		}
		#endregion

		#region Class events
		/// <summary>Allow to know when the container must be closed without any modification taken in account, when focus is lost</summary>
		/// <remarks>
		/// Depends on the content to raise the MustBeClosed event. All the IDropDownContent interface implementations must do it.
		/// </remarks>
		internal event MustBeClosedEventHandler MustBeClosed
		{
			add
			{
				lock (this)
				{
					this.mustBeClosedEventHandler += value;
				}
			}
			remove
			{
				lock (this)
				{
					this.mustBeClosedEventHandler -= value;
				}
			}
		}
		#endregion

		#region ClassMethods

		/// <summary>Allow client code to cancel the message hook</summary>
		public void CancelMessageHook()
		{
			if (this.hookedMessages != null)
				this.hookedMessages.IsHooking = false;
		}
		#endregion

		#region ClassProperties
		public bool Resizable
		{
			get
			{
				return this.resizable;
			}
			set
			{
				this.resizable = value;
			}
		}
		public bool ResizeTop
		{
			get
			{
				return this.resizeTop;
			}
			set
			{
				// Both paddings are cleared first so that switching between top and bottom never
				// leaves grip space on the side no longer used.
				this.DockPadding.Top = 0;
				this.DockPadding.Bottom = 0;
				this.resizeTop = value;
				// Padding for the grip is only reserved when Resizable is already true, so
				// Resizable must be set before ResizeTop.
				if (this.resizable)
				{
					// The cached grip bitmap is drawn mirrored for the chosen side, so it has to
					// be rebuilt.
					this.resizeGripBmp = null;
					if (this.resizeTop)
						this.DockPadding.Top = ResizeGripHeight + 1;
					else
						this.DockPadding.Bottom = ResizeGripHeight + 1;
				}
			}
		}

		/// <summary>Put the the control inside the dropdown window</summary>
		public void SetContent(IDropDownContent control)
		{
			// A null control removes, unhooks and disposes the current content and leaves hooking
			// unchanged.
			if (control == null)
			{
				if (this.content != null)
				{
					// Remove the previous one before inserting the new one
					(this.content as Control).Resize -= new EventHandler(OnContentSizeChanged);
					this.Controls.Remove(this.content as Control);
					(this.content as Control).Dispose();
					this.content = null;
				}
				return;
			}
			// The previous content is not removed here, so calling SetContent twice with non-null
			// controls keeps the old one as a child and its Resize handler attached.
			this.content = control;
			this.content.DropDownContainer = this;
			Control c = content as Control;
			if (c != null)
			{
				c.Resize += new EventHandler(OnContentSizeChanged);
				c.Parent = this;
				InitContentDisplay();
			}
			// Focus-loss hooking starts only once content exists, because OnMessageHooked tests
			// containment against the container's children.
			this.hookedMessages.IsHooking = true;
		}

		/// <summary>Get the content 'DropDown' part</summary>
		/// <remarks>Must be called after the SetContent method</remarks>
		public IDropDownContent DropDownContent
		{
			get
			{
				return this.content;
			}
		}

		/// <summary>Get the content 'Control' part. Could be useful for cliente code which need a reference
		/// to this control.</summary>
		/// <remarks>Must be called after the SetContent method</remarks>
		public Control ContentControl
		{
			get
			{
				return this.content as Control;
			}
		}

		/// <summary>
		/// Sizes the window to the content and places it just below the editor's client area,
		/// right-aligned or left-aligned in right-to-left layout, then moves it above the editor
		/// when it would pass the bottom of the working area.
		/// </summary>
		void InitContentDisplay()
		{
			Control content = this.content as Control;
			FieldPackEditor editor = this.parentField.OwnerFieldPack.OwnerEditor;
			this.Size = new Size(content.Width,
				content.Height);
			// compute the drop down's box location
			Rectangle screenWorkingArea = Screen.FromPoint(Control.MousePosition).WorkingArea;
			// The border offsets are half the difference between outer and client size, which
			// assumes equal borders on each side; the final -1 overlaps the editor's bottom edge
			// by one pixel.
			Point screenLoc = editor.PointToScreen(
				new Point(editor.IsRightToLeft ? 0 : editor.Width -
				(editor.Width-editor.ClientSize.Width)/2-this.Width,
				editor.ClientSize.Height
				+ (editor.Height-editor.ClientSize.Height)/2
				- 1
				));
			// DropDown's box must be contained in screen working area
			Rectangle bounds = editor.Bounds;
			// Keeps a one-pixel margin inside the left and right edges of the working area.
			if (screenLoc.X < screenWorkingArea.Left + 1)
				screenLoc.X = screenWorkingArea.Left + 1;
			else if (screenLoc.X + this.Width > screenWorkingArea.Right - 1)
				screenLoc.X = screenWorkingArea.Right - this.Width - 1;
			// When flipped, the window ends two pixels above the editor's top-left corner; the new
			// top is not checked against the screen top.
			if (screenLoc.Y + this.Height > screenWorkingArea.Bottom)
			{
				Point editorLoc = editor.PointToScreen(new Point(0, 0));
				screenLoc.Y = editorLoc.Y - this.Height - 2;
			}
			this.Location = screenLoc;
		}

		private void OnContentSizeChanged(object sender, EventArgs e)
		{
			InitContentDisplay();
		}

		#endregion

		#region IMessageHook Members
		public int SelectedIndex
		{
			get
			{
				if (this.content != null)
				{
					return this.content.GetSelectedIndex();
				}
				return -1;
			}
		}
		[CLSCompliant(false)]
		public bool OnMessageHooked(Control control, uint message, IntPtr wParam, IntPtr lParam)
		{
			// Only focus moving out of this window matters; focus moving between its own children
			// is ignored through IsChild on the window receiving focus.
			if (message == WM_KILLFOCUS)
				if (control != null && this.Contains(control) && !Win32Calls.IsChild(this.Handle, wParam))
				{
					Control newControl = Control.FromHandle(wParam);
					Point ptEdit = this.parentField.OwnerFieldPack.OwnerEditor.PointToClient(MousePosition);
					// Clicking back on the same field of the owner editor does not close the
					// drop-down, so that click can act on the button itself.
					if (!(newControl == this.parentField.OwnerFieldPack.OwnerEditor &&
						this.parentField.OwnerFieldPack.OwnerEditor.HitTest(ptEdit) == this.parentField))
						// We are always in modal loop - Get out now
						FireMustBeClosedEvent(true, newControl);
				}
			// Always false, so the hooked message is still handled normally.
			return false;
		}

		/// <summary>Indicates to the content part that is inside the window that it must close</summary>
		/// <remarks>Doesn't modify the value of the field associated to the drop down window</remarks>
		public void FireMustBeClosedEvent(bool reasonLostFocus, Control wndTakingFocus)
		{
			// Reentrancy guard: a handler that closes the window can trigger another focus loss,
			// and that nested notification is dropped.
			if (this.mustBeClosedTreatmentInProgress)
				return;
			this.mustBeClosedTreatmentInProgress = true;
			if (this.mustBeClosedEventHandler != null)
				this.mustBeClosedEventHandler(this, new ControlStateEventArgs(reasonLostFocus, wndTakingFocus));
			this.mustBeClosedTreatmentInProgress = false;
		}

		/// <summary>Indicates to the content part that is inside the window that it must close</summary>
		/// <remarks>Doesn't modify the value of the field associated to the drop down window</remarks>
		public void FireMustBeClosedEvent(bool toBeValidated)
		{
			if (this.mustBeClosedTreatmentInProgress)
				return;
			this.mustBeClosedTreatmentInProgress = true;
			if (this.mustBeClosedEventHandler != null)
				this.mustBeClosedEventHandler(this, new ControlStateEventArgs(toBeValidated));
			this.mustBeClosedTreatmentInProgress = false;
		}
		#endregion

		#region Painting and sizing
		/// <summary>Create the sizing control</summary>
		private Bitmap GenerateResizeGripBitmap(Graphics g)
		{
			if (this.resizeGripBmp == null)
			{
				// Created with the paint Graphics so the bitmap matches its resolution.
				this.resizeGripBmp = new Bitmap(ResizeGripHeight, ResizeGripHeight, g);
				Graphics bmpDC = Graphics.FromImage(this.resizeGripBmp);
				try
				{
					Matrix m = new Matrix();
					// The translate-and-scale pair mirrors the standard bottom-right grip
					// horizontally, and also vertically when resizing from the top, so it sits in
					// the left corner facing outward.
					m.Translate(ResizeGripHeight + 1, this.ResizeTop ? ResizeGripHeight + 1 : 0);
					m.Scale(-1, this.ResizeTop ? -1 : 1);
					bmpDC.Transform = m;
					ControlPaint.DrawSizeGrip(bmpDC, this.BackColor, 0, 0, ResizeGripHeight, ResizeGripHeight);
					bmpDC.ResetTransform();
				}
				finally
				{
					if (bmpDC != null)
						bmpDC.Dispose();
				}
				// BackColor turns transparent, so only the grip lines are drawn over the window.
				this.resizeGripBmp.MakeTransparent(this.BackColor);
			}
			return this.resizeGripBmp;
		}
		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint(e);
			if (this.resizable)
			{
				Rectangle r = new Rectangle(0, this.ResizeTop ? -1 : this.Height - ResizeGripHeight - 3, ResizeGripHeight, ResizeGripHeight);
				Graphics g = e.Graphics;
				g.DrawImage(GenerateResizeGripBitmap(e.Graphics), r);
				// The separator line follows the content edge beside the grip band; ContentControl
				// must be set whenever Resizable is true or this throws.
				int bottomSplitterY = this.ResizeTop ? ContentControl.Top - 1 : ContentControl.Bottom;
				Pen p = new Pen(SystemColors.ControlDark, 1.0f);
				g.DrawLine(p, 0, bottomSplitterY, this.Width, bottomSplitterY);
				p.Dispose();
			}
		}
		private ResizeArea GetSizingZone(Point pt)
		{
			if (this.ResizeTop)
			{
				Rectangle r = new Rectangle(0, 0, ResizeGripHeight, ResizeGripHeight);
				if (r.Contains(pt))
					return ResizeArea.TopLeftCorner;
			}
			else
			{
				Rectangle r = new Rectangle(0, this.Height - ResizeGripHeight, ResizeGripHeight, ResizeGripHeight);
				if (r.Contains(pt))
					return ResizeArea.BottomLeftCorner;
			}
			// The full-width edge band is half the grip height; the corner test runs first so the
			// corner has priority.
			int resizeBandsHeight = ResizeGripHeight / 2;
			Rectangle rr = new Rectangle(0, this.ResizeTop ? 0 : this.Height - resizeBandsHeight, this.Width, resizeBandsHeight);
			if (rr.Contains(pt))
				return ResizeArea.VerticalEdge;

			return ResizeArea.None;
		}
		protected override void OnMouseDown(MouseEventArgs e)
		{
			if (e.Button == MouseButtons.Left)
			{
				this.overSizingGrip = this.GetSizingZone(new Point(e.X, e.Y));
				if (this.overSizingGrip != ResizeArea.None)
				{
					this.resizingAnchorPoint = this.PointToScreen(new Point(e.X, e.Y));
					this.Capture = true;
				}
			}
			base.OnMouseDown(e);
		}
		protected override void OnMouseMove(MouseEventArgs e)
		{
			if (this.overSizingGrip != ResizeArea.None)
			{
				Point newSizingPoint = PointToScreen(new Point(e.X, e.Y));
				int deltaY = newSizingPoint.Y - this.resizingAnchorPoint.Y;
				// Dragging the edge band changes only the height; the corners change the width as
				// well.
				int deltaX = (this.overSizingGrip != ResizeArea.VerticalEdge) ? newSizingPoint.X - this.resizingAnchorPoint.X : 0;
				// When the minimum is reached, the anchor moves by the allowed amount only, so the
				// pointer has to come back past that point before growth resumes.
				if (this.Width - deltaX < MinSize.Width)
				{
					deltaX = this.Width - MinSize.Width;
					this.resizingAnchorPoint.X = this.Right - MinSize.Width + this.resizingAnchorPoint.X - this.Left;
				}
				else
					this.resizingAnchorPoint.X = newSizingPoint.X;
				if (this.resizeTop)
				{
					if (this.Height - deltaY < MinSize.Height)
					{
						deltaY = this.Height - MinSize.Height;
						this.resizingAnchorPoint.Y = this.Bottom - MinSize.Height + this.resizingAnchorPoint.Y - this.Top;
					}
					else
						this.resizingAnchorPoint.Y = newSizingPoint.Y;
				}
				else
				{
					if (this.Height + deltaY < MinSize.Height)
					{
						deltaY = MinSize.Height - this.Height;
						this.resizingAnchorPoint.Y = this.Top + MinSize.Height + this.resizingAnchorPoint.Y - this.Bottom;
					}
					else
						this.resizingAnchorPoint.Y = newSizingPoint.Y;
				}

				Rectangle BeforeBounds = this.Bounds;
				// The left edge moves with the drag while the right edge stays, since the grip
				// sits in the left corner.
				if (!this.resizeTop)
					this.Bounds = new Rectangle(this.Left + deltaX, this.Top,
						this.Width - deltaX, this.Height + deltaY);
				else
					this.Bounds = new Rectangle(this.Left + deltaX, this.Top + deltaY,
						this.Width - deltaX, this.Height - deltaY);
				// Refresh only when the bounds actually changed, to avoid repainting on every
				// mouse move once clamped.
				if (BeforeBounds != this.Bounds)
					Refresh();
			}
			else
			{
				// Update cursor if over moveH, moveV, size
				ResizeArea overArea = this.GetSizingZone(new Point(e.X, e.Y));
				switch (overArea)
				{
					case ResizeArea.VerticalEdge:
						this.Cursor = Cursors.SizeNS;
						break;
					case ResizeArea.BottomLeftCorner:
						this.Cursor = Cursors.SizeNESW;
						break;
					case ResizeArea.TopLeftCorner:
						this.Cursor = Cursors.SizeNWSE;
						break;
					default:
						this.Cursor = null;
						break;
				}
			}
			base.OnMouseMove(e);
		}
		protected override void OnMouseLeave(EventArgs e)
		{
			this.Cursor = null;
			base.OnMouseLeave(e);
		}
		protected override void OnMouseUp(MouseEventArgs e)
		{
			base.OnMouseUp(e);
			if (e.Button == MouseButtons.Left)
			{
				this.overSizingGrip = ResizeArea.None;
				this.Capture = false;
			}
		}
		/// <summary>For hotkeys processing</summary>
		[SecurityPermission(SecurityAction.LinkDemand, Flags = SecurityPermissionFlag.UnmanagedCode)]
		protected override bool ProcessKeyPreview(ref System.Windows.Forms.Message m)
		{
			if (m.Msg == Win32Calls.WM_KEYDOWN)
			{
				Keys key = (Keys)(int)m.WParam;
				// Enter and F4, or Alt+Up and Alt+Down below, close the drop-down with validation,
				// as they do for a combo box.
				if (key == Keys.Return || key == Keys.F4)
				{
					// validated
					FireMustBeClosedEvent(true);
					return true;
				}
			}
			else if (m.Msg == Win32Calls.WM_SYSKEYDOWN)
			{
				Keys key = (Keys)(int)m.WParam;
				if (key == Keys.Down || key == Keys.Up)
				{
					// validated
					FireMustBeClosedEvent(true);
					return true;
				}
			}
			return false;
		}
		protected override void OnVisibleChanged(EventArgs e)
		{
			if (!this.Visible)
				this.hookedMessages.IsHooking = false;
			// Cleared on every visibility change so the grip is redrawn with the current BackColor
			// and side.
			this.resizeGripBmp = null;
			base.OnVisibleChanged(e);
		}
		/// <summary>Makes the drop down window a popup window</summary>
		protected override CreateParams CreateParams
		{
			[SecurityPermission(SecurityAction.LinkDemand, Flags = SecurityPermissionFlag.UnmanagedCode)]
			get
			{
				CreateParams result = base.CreateParams;
				result.ExStyle |= Win32Calls.WS_EX_TOOLWINDOW | Win32Calls.WS_EX_TOPMOST;
				result.Style |= unchecked((int)Win32Calls.WS_POPUP);
				// Is3DAppearance is internal to Windows Forms, so it is read through reflection;
				// this throws if that type or property is absent.
				Type uiStateModes = typeof(Form).Assembly.GetType("System.Windows.Forms.CommonUIStateModes"); // absent under Mono
				bool is3DAppearance = (Environment.Version.Major == 1 || uiStateModes == null) ? ThemeRenderer.IsAppThemed : (bool)uiStateModes.GetProperty("Is3DAppearance").GetValue(null, null);
				switch (this.FormBorderStyle)
				{
					case FormBorderStyle.FixedSingle:
						result.Style |= Win32Calls.WS_BORDER;
						break;
					case FormBorderStyle.Fixed3D:
						if (is3DAppearance)
							result.Style |= Win32Calls.WS_BORDER;
						else
							result.ExStyle |= Win32Calls.WS_EX_CLIENTEDGE;
						break;
				}
				return result;
			}
		}
		#endregion

		#region Modal loop part
		/// <summary>Typically called from an edit part of a composed field in edit mode</summary>
		public void DoModalLoop()
		{
			// Runs until the window is hidden; each pass handles pending messages and then waits
			// up to 250 ms for new input, so the loop does not busy-spin.
			bool focusOnListBox = this.Focus();
			// Now do everything possible with events and messages until our modal loop ends
			while (this.Visible)
			{
				Application.DoEvents();
				int r = Win32Calls.MsgWaitForMultipleObjects(
					0, // no objects passed
					IntPtr.Zero, // no objects passed
					true, // i.e. wait for all, although none are being passed
					250,
					255);
			}
		}
		#endregion
	}
}
