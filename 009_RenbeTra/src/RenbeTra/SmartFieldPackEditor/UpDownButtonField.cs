/*
 * Spin-button area of a field pack: it is read-only but actionable, and it is sized as a scroll
 * bar's width by the editor's client height. Pressing the upper or lower half steps the editor's
 * selected field once and starts an auto-repeat timer; while the editor holds mouse capture, each
 * tick steps again at a shorter interval. Mouse moves track which half is pressed or hovered for
 * drawing, and release or leaving stops the timer.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace RenbeTra.SmartFieldPackEditor
{
	public class UpDownButtonField : Field
	{
		public enum ButtonID
		{
			None,
			Up,
			Down
		}

		public UpDownButtonField()
		{
			Name = UpDownButtonField.UpDownButtonFieldName;

			// Not selectable and not editable, but you can increment/decrement when 
			// the mouse is upon this field.
			ReadOnly = true;
			Actionable = true;
		}

		public static readonly string UpDownButtonFieldName = "UpDownButton";

		/// <summary>
		/// Always returns false, and the setter ignores its input, so the pack cannot make this
		/// field selectable.
		/// </summary>
		public override bool Selectable
		{
			get { return false; }
			set
			{
				// Can't set Selectable from outside...
			}
		}

		public override Size GetSize(Graphics graphics)
		{
			return new Size(SystemInformation.VerticalScrollBarWidth, OwnerFieldPack.OwnerEditor.ClientRectangle.Height);
		}

		public override void Draw(Graphics graphics, Rectangle rect, bool selected)
		{
			rect = TransformRectIfRTL(rect);
			OwnerFieldPack.OwnerEditor.DrawUpDownButton(graphics, rect, mouseDown, mouseOver, OwnerFieldPack.OwnerEditor.Enabled, OwnerFieldPack.Enabled);
		}

		public override void OnMouseDown(MouseEventArgs e)
		{
			if (OwnerFieldPack.Enabled)
			{
				Rectangle rect = OwnerFieldPack.OwnerEditor.GetRect(CurrentlyDisplayedAtRect);

				// The upper half of the displayed rectangle is Up and the rest is Down;
				// mouseClicked remembers the pressed half for the whole drag, while mouseDown
				// tracks whether it is still pressed.
				if (e.Y < rect.Height / 2)
				{
					mouseClicked = ButtonID.Up;
					mouseDown = ButtonID.Up;
				}
				else
				{
					mouseClicked = ButtonID.Down;
					mouseDown = ButtonID.Down;
				}

				OwnerFieldPack.OwnerEditor.Invalidate();
				// Capture keeps mouse events coming while the pointer is dragged off the button,
				// and OnTimerTick only repeats while capture is held.
				OwnerFieldPack.OwnerEditor.Capture = true;

				Button(mouseDown);
				StartTimer();
			}

			base.OnMouseDown(e);
		}

		private void Button(ButtonID button)
		{
			Field selectedField = OwnerFieldPack.OwnerEditor.SelectedField;

			if (selectedField != null)	// Obvious, but forgetable...
			{
				// Ends any typing in the selected field before stepping it.
				selectedField.EditionInProgress = false;

				// The direction comes from the mouseDown field.
				if (mouseDown == ButtonID.Up)
					selectedField.Increment();
				else
				{
					// ButtonID.Down
					selectedField.Decrement();
				}
			}
		}

		public override void OnMouseMove(MouseEventArgs e)
		{
			Rectangle rect = OwnerFieldPack.OwnerEditor.GetRect(CurrentlyDisplayedAtRect);

			if (OwnerFieldPack.OwnerEditor.Capture)
			{
				Rectangle r = rect;
				r.Height = r.Height / 2;

				// Only the half that was first pressed counts: leaving it pauses repeating and
				// clears mouseDown, and coming back restarts the timer.
				if (mouseClicked == ButtonID.Down)
					r.Y = r.Y + r.Height;

				if (r.Contains(e.X, e.Y))
				{
					if (mouseDown != mouseClicked)
					{
						StartTimer();
						mouseDown = mouseClicked;
						OwnerFieldPack.OwnerEditor.Invalidate();
					}
				}
				else
				{
					if (mouseDown != ButtonID.None)
					{
						StopTimer();
						mouseDown = ButtonID.None;
						OwnerFieldPack.OwnerEditor.Invalidate();
					}
				}
			}

			// The hover halves use rect's left edge but start at y = 0; for a height of 20, each
			// half is 10 pixels high.
			int halfHeight = (int)Math.Round(rect.Height / 2.0);
			int width = rect.Width;
			Rectangle rectUp = new Rectangle(rect.Left, 0, width, halfHeight);
			Rectangle rectDown = new Rectangle(rect.Left, halfHeight, width, halfHeight);

			if (rectUp.Contains(e.X, e.Y))
			{
				mouseOver = ButtonID.Up;
				OwnerFieldPack.OwnerEditor.Invalidate();
			}
			else
			{
				if (rectDown.Contains(e.X, e.Y))
				{
					mouseOver = ButtonID.Down;
					OwnerFieldPack.OwnerEditor.Invalidate();
				}
			}

			base.OnMouseMove(e);
		}

		public override void OnMouseUp(MouseEventArgs e)
		{
			Rectangle rect = OwnerFieldPack.OwnerEditor.GetRect(CurrentlyDisplayedAtRect);

			if (rect.Contains(new Point(e.X, e.Y)))
			{
				// Only a left release clears the pressed state, but any release inside the button
				// stops the timer and releases capture; a release outside the rectangle leaves
				// both as they are.
				if (e.Button == MouseButtons.Left)
					mouseDown = ButtonID.None;

				mouseClicked = ButtonID.None;
				StopTimer();
				OwnerFieldPack.OwnerEditor.Capture = false;
				OwnerFieldPack.OwnerEditor.Invalidate();
			}

			base.OnMouseUp(e);
		}

		public override void OnMouseLeave(EventArgs e)
		{
			StopTimer();
			mouseOver = ButtonID.None;
			mouseDown = ButtonID.None;
			OwnerFieldPack.OwnerEditor.Invalidate();

			base.OnMouseLeave(e);
		}

		protected void StartTimer()
		{
			if (m_timer == null)
			{
				m_timer = new Timer();

				m_timer.Tick += new EventHandler(OnTimerTick);
			}

			// Each start resets the delay to 500 ms.
			m_timeOut = 500;
			m_timer.Interval = m_timeOut;
			m_timer.Start();
		}

		protected void StopTimer()
		{
			if (m_timer != null)
			{
				m_timer.Stop();
				// The timer is disposed and nulled so the next StartTimer builds a fresh one.
				m_timer.Dispose();
				m_timer = null;
			}
		}

		private void OnTimerTick(object sender, EventArgs e)
		{
			if (OwnerFieldPack.OwnerEditor.Capture == true)
			{
				Button(mouseDown);
				// The delay shrinks to 70% on each tick with integer truncation (500, 350, 245,
				// 171, and so on) down to a floor of 1 ms.
				m_timeOut *= 7;
				m_timeOut /= 10;
				if (m_timeOut < 1)
					m_timeOut = 1;

				m_timer.Interval = m_timeOut;
			}
		}

		// Mouse management

		private ButtonID mouseClicked = ButtonID.None;
		private ButtonID mouseDown = ButtonID.None;
		private ButtonID mouseOver = ButtonID.None;

		// Timer management

		private Timer m_timer;
		private int m_timeOut;
	}
}
