using System;
using System.Windows.Forms;

namespace Licensing
{
	/// <summary>
	/// Reports to an IMessageHook when the control or one of its children loses the focus
	/// (WM_KILLFOCUS, wParam = handle of the window taking the focus). It follows the controls'
	/// LostFocus events, so it needs no native hook.
	/// </summary>
	internal class MessageHook
	{
		private const uint WM_KILLFOCUS = 0x0008;
		private Control control;
		private IMessageHook hook;
		private bool isHooking;

		public MessageHook(Control control, IMessageHook hook)
		{
			this.control = control;
			this.hook = hook;
			Attach(control);
		}

		public bool IsHooking
		{
			get { return isHooking; }
			set { isHooking = value; }
		}

		private void Attach(Control c)
		{
			c.LostFocus += new EventHandler(OnLostFocus);
			c.ControlAdded += new ControlEventHandler(OnControlAdded);
			foreach (Control child in c.Controls)
				Attach(child);
		}

		private void OnControlAdded(object sender, ControlEventArgs e)
		{
			Attach(e.Control);
		}

		private void OnLostFocus(object sender, EventArgs e)
		{
			if (!isHooking || control.IsDisposed || !control.IsHandleCreated)
				return;
			Control lost = (Control)sender;
			// The control taking the focus is known once the focus change is over.
			control.BeginInvoke(new MethodInvoker(delegate
			{
				if (!isHooking)
					return;
				Control focused = FindFocused();
				hook.OnMessageHooked(lost, WM_KILLFOCUS, focused != null ? focused.Handle : IntPtr.Zero, IntPtr.Zero);
			}));
		}

		private static Control FindFocused()
		{
			foreach (Form form in Application.OpenForms)
			{
				Control c = FindFocused(form);
				if (c != null)
					return c;
			}
			return null;
		}

		private static Control FindFocused(Control parent)
		{
			if (parent.Focused)
				return parent;
			foreach (Control child in parent.Controls)
			{
				Control c = FindFocused(child);
				if (c != null)
					return c;
			}
			return null;
		}
	}
}
