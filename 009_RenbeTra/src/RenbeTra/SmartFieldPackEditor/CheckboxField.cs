using System;
using System.Drawing;
using System.Windows.Forms;
using Licensing;

namespace RenbeTra.SmartFieldPackEditor
{
	/// <summary>
	/// Represents a checkbox in a <see cref="FieldPack"/>
	/// </summary>
	public class CheckboxField : Field
	{
		/// <summary>
		/// Internal state used to draw control
		/// </summary>
		bool mPressed = false;

		/// <summary>
		/// Internal state used to draw control
		/// </summary>
		bool mMouseOn = false;

		/// <summary>
		/// Initializes a new instance of the <see cref="CheckboxField"/> class
		/// </summary>
		/// <param name="checkedState">Initial state of checkbox</param>
		public CheckboxField(bool checkedState) : base()
		{
			Name = CheckboxFieldName;
			Value = checkedState;
		}

		/// <summary>
		/// Name of the field
		/// </summary>
		public static readonly string CheckboxFieldName = StringTable.ReadString(6282);

		/// <summary>
		/// Computes size of field
		/// </summary>
		/// <param name="graphics">Graphics from parent control</param>
		/// <returns>Size of field</returns>
		public override Size GetSize(Graphics graphics)
		{
			// As wide as the system menu check mark and as tall as the editor; the owner editor
			// must be set before sizing.
			return new Size(SystemInformation.MenuCheckSize.Width, OwnerFieldPack.OwnerEditor.ClientRectangle.Height);
		}

		/// <summary>
		/// Gets / sets value of checkbox
		/// </summary>
		public bool Checked
		{
			get { return (bool)Value; }
			set
			{
				// Changing Checked goes through the pack so that the pack's value is recomputed;
				// setting it to the same state does nothing.
				if ((bool)Value != value)
					OwnerFieldPack.ComputeAndSetValueFromField(this, value);
			}
		}

		/// <summary>
		/// Gets the string that represents value of field
		/// </summary>
		public override string Text
		{
			get
			{ return StringTable.ReadString(2520); }
		}

		/// <summary>
		/// Draws the field
		/// </summary>
		/// <param name="graphics">Destination graphics</param>
		/// <param name="rect">Destination rectangle</param>
		/// <param name="selected">Indicates if field is currently selected</param>
		public override void Draw(Graphics graphics, Rectangle rect, bool selected)
		{
			// Centres a square box vertically, using the width as the side length.
			rect.Y = (rect.Height - rect.Width) / 2;
			rect.Height = rect.Width;
			rect = TransformRectIfRTL(rect);

			OwnerFieldPack.OwnerEditor.DrawCheckBox(this, graphics, rect, mPressed, mMouseOn, selected);
		}

		/// <summary>
		/// Indicates if a character is valid block for this field
		/// </summary>
		/// <param name="c"><see cref="Char"/> to be tested</param>
		/// <returns>Returns <c>true</c> is character is valid, returns false otherwise</returns>
		public override bool IsValidChar(char c)
		{
			// Only space is accepted, so other keys never reach OnKeyPress.
			return (c == ' '); // space
		}

		/// <summary>
		/// Event handler called when key is pressed
		/// </summary>
		/// <param name="e">A <see cref="KeyPressEventArgs"/> that contains event data.</param>
		/// <param name="outOfEdition">Returns true if field has lost focus and is out of field pack, returns false otherwise</param>
		public override void OnKeyPress(KeyPressEventArgs e, out bool outOfEdition)
		{
			// A key press sets Value directly and skips the pack recompute that Checked performs.
			Value = !Checked;
			outOfEdition = false;
		}

		/// <summary>
		/// Event handler called when mouse is pressed
		/// </summary>
		/// <param name="e">A <see cref="MouseEventArgs"/> that contains event data.</param>
		public override void OnMouseDown(MouseEventArgs e)
		{
			mPressed = mMouseOn = true;
			OwnerFieldPack.OwnerEditor.Invalidate();
			// Capturing the mouse sends the release here even if the pointer has left the box.
			OwnerFieldPack.OwnerEditor.Capture = true;

			base.OnMouseDown(e);
		}

		/// <summary>
		/// Event handler called when mouse is moved
		/// </summary>
		/// <param name="e">A <see cref="MouseEventArgs"/> that contains event data.</param>
		public override void OnMouseMove(MouseEventArgs e)
		{
			if (!mMouseOn)
			{
				mMouseOn = true;
				OwnerFieldPack.OwnerEditor.Invalidate();
			}

			base.OnMouseMove(e);
		}

		/// <summary>
		/// Event handler called when mouse leave field
		/// </summary>
		/// <param name="e">A <see cref="EventArgs"/> that contains event data.</param>
		public override void OnMouseLeave(EventArgs e)
		{
			mMouseOn = false;
			OwnerFieldPack.OwnerEditor.Invalidate();

			base.OnMouseLeave(e);
		}

		/// <summary>
		/// Event handler called when mouse is up
		/// </summary>
		/// <param name="e">A <see cref="MouseEventArgs"/> that contains event data.</param>
		public override void OnMouseUp(MouseEventArgs e)
		{
			// A click toggles only if the pointer is still over the box on release; leaving clears
			// mMouseOn and cancels the click.
			if (mPressed && mMouseOn)
				Checked = !Checked;

			mPressed = mMouseOn = false;

			OwnerFieldPack.OwnerEditor.Invalidate();
			// Capture is released after every button-up, toggled or not.
			OwnerFieldPack.OwnerEditor.Capture = false;

			base.OnMouseUp(e);
		}
	}
}
