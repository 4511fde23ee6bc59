/*
 * Makes a push-button field for a field pack. It draws either an image or a text label through the
 * owning editor and is always as tall as the editor's client area. Mouse events track two flags:
 * pressed and hovered. A press sets both flags and captures the mouse, moving over the button sets
 * hovered, and leaving clears hovered. On release, Clicked is raised only if both flags are still
 * set, and then the flags are cleared and capture is released. Each state change invalidates the
 * editor so the button is repainted.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace RenbeTra.SmartFieldPackEditor {
	public class ButtonField : Field {

		#region Constructors

		/// <summary>
		/// The other constructors chain here, so Name, ReadOnly and Actionable are set before they
		/// store a label or an image.
		/// </summary>
		public ButtonField() {
			Name = ButtonFieldName;
			ReadOnly = true;
			Actionable = true;
		}

		public ButtonField(string label): this() {
			this.label = label;
		}

		/// <summary>
		/// A non-null image takes precedence over the label in both GetSize and Draw.
		/// </summary>
		public ButtonField(Image image): this() {
			this.image = image;
		}

		#endregion

		#region Properties
		public static readonly string ButtonFieldName = "_ButtonField";

		private string label = Licensing.StringTable.ReadString(4031);
		/// <summary>
		/// Set only by a mouse-down while the pack is enabled. It survives leaving the button, so
		/// the button can still click if the pointer comes back before release.
		/// </summary>
		private bool buttonPressed = false;
		private bool buttonFocused = false;

		private Image image = null;
		public Image Image {
			get {
				return image;
			}

			set {
				image = value;
			}
		}
		
		/// <summary>
		/// Always false; the setter ignores its value.
		/// </summary>
		public override bool Selectable {
			get {
				return false;
			}
			set {
			}
		}
		#endregion

		#region Draw and Size
		/// <summary>
		/// Width is the image width plus 8 when themed or 6 when not, so a 16 px themed image gives
		/// 24. An empty or null label gives the scroll-bar width; otherwise the width is the text
		/// width plus 10.
		/// </summary>
		public override Size GetSize(Graphics graphics) {
			if (image != null)
				return new Size(image.Width + (Licensing.ThemeRenderer.IsAppThemed ? 8 : 6), OwnerFieldPack.OwnerEditor.ClientRectangle.Height);

			if ((label == null) || (label.Length == 0))
				return new Size(SystemInformation.VerticalScrollBarWidth, OwnerFieldPack.OwnerEditor.ClientRectangle.Height);

			return new Size(GetSize(graphics, label).Width + 10, OwnerFieldPack.OwnerEditor.ClientRectangle.Height);
		}

		public override void Draw(Graphics graphics, Rectangle rect, bool selected) {
			// The rectangle is transformed for right-to-left layout before the button and its
			// content are drawn.
			rect = TransformRectIfRTL(rect);
			OwnerFieldPack.OwnerEditor.DrawButton(graphics, rect, buttonPressed, buttonFocused, OwnerFieldPack.OwnerEditor.Enabled, OwnerFieldPack.Enabled);
			if (image != null) {
				// Centres the image inside the border inset. With the themed inset of 4, a 24 px
				// rect and a 16 px image give 4 + (24 - 16 - 8) / 2 = 4. Integer division rounds
				// odd leftovers down.
				int x = (Licensing.ThemeRenderer.IsAppThemed ? 4 : 3) + (rect.Width - image.Width - (Licensing.ThemeRenderer.IsAppThemed ? 8 : 6)) / 2;
				int y = (Licensing.ThemeRenderer.IsAppThemed ? 4 : 3) + (rect.Height - image.Height - (Licensing.ThemeRenderer.IsAppThemed ? 8 : 6)) / 2;
				graphics.DrawImage(image, rect.Left + x, rect.Top + y, image.Width, image.Height);
			} else {
				// The text colour depends on both the editor and the pack being enabled.
				// DT_RTLREADING replaces DT_LEFT when the editor is right-to-left.
				if ((label != null) && (label.Length > 0))
					Win32Calls.DrawText(graphics, label, ref rect, Font,
						OwnerFieldPack.OwnerEditor.DrawManager.GetButtonTextColor(
							OwnerFieldPack.OwnerEditor.Enabled && OwnerFieldPack.Enabled
							),
						(int) Win32Calls.DrawTextFormats.DT_SINGLELINE | (int)Win32Calls.DrawTextFormats.DT_VCENTER | (int)Win32Calls.DrawTextFormats.DT_CENTER |
						(!OwnerFieldPack.OwnerEditor.IsRightToLeft ? 
							(int) Win32Calls.DrawTextFormats.DT_LEFT : 
							(int)Win32Calls.DrawTextFormats.DT_RTLREADING)
						);
			}
		}

		#endregion

		#region Mouse and Event
		/// <summary>
		/// On a disabled pack there is no pressed state and no capture, but the base handler still
		/// runs.
		/// </summary>
		public override void OnMouseDown(MouseEventArgs e) {
			if (OwnerFieldPack.Enabled) {
				buttonPressed = true;
				buttonFocused = true;
				OwnerFieldPack.OwnerEditor.Invalidate();
				// Capture keeps the mouse-up coming to this editor even when the button is
				// released outside it, so the flags always get reset.
				OwnerFieldPack.OwnerEditor.Capture = true;
			}
			base.OnMouseDown(e);
		}

		public override void OnMouseMove(MouseEventArgs e) {
			// Invalidates only when hover turns on, not on every move.
			if (!buttonFocused) {
				buttonFocused = true;
				OwnerFieldPack.OwnerEditor.Invalidate();
			}
			base.OnMouseMove(e);
		}

		/// <summary>
		/// A release after the pointer has left cancels the click, because leaving cleared
		/// buttonFocused. Both flags are reset and capture is released in every case.
		/// </summary>
		public override void OnMouseUp(MouseEventArgs e) {
			if (buttonPressed && buttonFocused)
				RunButton();
			buttonPressed = false;
			buttonFocused = false;

			OwnerFieldPack.OwnerEditor.Invalidate();
			OwnerFieldPack.OwnerEditor.Capture = false;
			base.OnMouseUp(e);
		}

		public override void OnMouseLeave(EventArgs e) {
			buttonFocused = false;
			OwnerFieldPack.OwnerEditor.Invalidate();
			base.OnMouseLeave(e);
		}

		#endregion

		#region Event
		private EventHandler evButtonClicked = null;
		public event EventHandler Clicked {
			add { evButtonClicked += value; }
			remove { evButtonClicked -= value; }
		}

		/// <summary>
		/// Can also be called from code to raise Clicked; it does nothing when there are no
		/// subscribers.
		/// </summary>
		public void RunButton() {
			if (evButtonClicked != null)
				evButtonClicked(this, EventArgs.Empty);
		}
		#endregion
	}
}
