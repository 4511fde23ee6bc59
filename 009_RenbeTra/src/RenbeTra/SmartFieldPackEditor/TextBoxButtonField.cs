/*
 * A ButtonField variant with its own Name. It paints the normal button and then draws a small
 * I-beam glyph centred on it, in the button text colour.
 */
using System.Drawing;
using System.Windows.Forms;

namespace RenbeTra.SmartFieldPackEditor {
	public class TextBoxButtonField : ButtonField {
		#region Constructors

		public TextBoxButtonField() {
			Name = TextBoxButtonFieldName;
		}

		#endregion

		#region Properties
		public static readonly string TextBoxButtonFieldName = "_TextBoxButtonField";
		#endregion

		#region Draw and Size
		public override void Draw(Graphics graphics, Rectangle rect, bool selected) {
			base.Draw(graphics, rect, selected);
			CustomDrawManager drawManager = OwnerFieldPack.OwnerEditor.DrawManager;
			Pen p = new Pen(drawManager.GetButtonTextColor(OwnerFieldPack.OwnerEditor.Enabled && OwnerFieldPack.Enabled));
			// The try/finally disposes the pen even if a draw call throws.
			try {
				// A 4 px wide box starting 3 px down and 8 px shorter than the button. For a 24 px
				// wide button it starts 9 px in.
				rect = new Rectangle(rect.Left + (rect.Width - 5) / 2, rect.Top + 3, 4, rect.Height - 8);
				graphics.DrawLine(p, rect.Left, rect.Top, rect.Left + 1, rect.Top);
				graphics.DrawLine(p, rect.Right, rect.Top, rect.Right - 1, rect.Top);
				// Short top and bottom bars on each side, joined by this vertical stroke at Left +
				// 2, form the I-beam shape.
				graphics.DrawLine(p, rect.Left + 2, rect.Top + 1, rect.Left + 2, rect.Bottom - 1);
				graphics.DrawLine(p, rect.Left, rect.Bottom, rect.Left + 1, rect.Bottom);
				graphics.DrawLine(p, rect.Right, rect.Bottom, rect.Right - 1, rect.Bottom);
			} finally {
				if (p != null)
					p.Dispose();
			}
		}
		#endregion
	}
}
