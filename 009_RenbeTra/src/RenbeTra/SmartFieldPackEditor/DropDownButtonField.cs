using System;
using System.Drawing;
using System.Windows.Forms;

namespace RenbeTra.SmartFieldPackEditor
{
	/// <summary>
	/// The button that opens and closes the editor's drop-down.
	/// </summary>
	public class DropDownButtonField : Field
	{
		public static readonly string DropDownButtonFieldName = "DropDownButton";

		private bool mPressed = false;
		private bool mMouseOn = false;

		public DropDownButtonField()
		{
			Name = DropDownButtonFieldName;
			ReadOnly = true;
			Actionable = true;
		}

		public override bool Selectable
		{
			get { return false; }
			set { }
		}

		public override Size GetSize(Graphics graphics)
		{
			return new Size(SystemInformation.VerticalScrollBarWidth, OwnerFieldPack.OwnerEditor.ClientRectangle.Height);
		}

		public override void Draw(Graphics graphics, Rectangle rect, bool selected)
		{
			rect = TransformRectIfRTL(rect);
			FieldPackEditor editor = OwnerFieldPack.OwnerEditor;
			editor.DrawManager.DrawDropDownButton(graphics, rect, mPressed || editor.IsDropDownOpen, mMouseOn || editor.IsDropDownOpen, editor.Enabled, OwnerFieldPack.Enabled);
		}

		public override void OnMouseDown(MouseEventArgs e)
		{
			FieldPackEditor editor = OwnerFieldPack.OwnerEditor;
			if (OwnerFieldPack.Enabled && e.Button == MouseButtons.Left)
			{
				mPressed = mMouseOn = true;
				if (editor.IsDropDownOpen)
					editor.CloseDropDown(false);
				else
					editor.OpenDropDown();
				mPressed = false;
				editor.Invalidate();
			}
			base.OnMouseDown(e);
		}

		public override void OnMouseMove(MouseEventArgs e)
		{
			if (!mMouseOn)
			{
				mMouseOn = true;
				OwnerFieldPack.OwnerEditor.Invalidate();
			}
			base.OnMouseMove(e);
		}

		public override void OnMouseLeave(EventArgs e)
		{
			mMouseOn = false;
			OwnerFieldPack.OwnerEditor.Invalidate();
			base.OnMouseLeave(e);
		}
	}
}
