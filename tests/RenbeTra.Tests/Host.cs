using System;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;

namespace RenbeTra.Tests
{
	/// <summary>Shows controls on a form and feeds them keys and clicks as window messages.</summary>
	internal sealed class Host : IDisposable
	{
		public readonly Form Form = new Form();

		public Host(params Control[] controls)
		{
			Form.StartPosition = FormStartPosition.Manual;
			Form.Location = new Point(0, 0);
			Form.Size = new Size(500, 300);
			int y = 5;
			foreach (Control c in controls)
			{
				c.Location = new Point(5, y);
				y += c.Height + 5;
				Form.Controls.Add(c);
			}
			Form.Show();
			Application.DoEvents();
		}

		public static void Send(Control c, int msg, int wParam, int lParam)
		{
			Message m = Message.Create(c.Handle, msg, (IntPtr)wParam, (IntPtr)lParam);
			object[] args = { m };
			typeof(Control).GetMethod("WndProc", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(c, args);
			Application.DoEvents();
		}

		public static void Key(Control c, Keys key)
		{
			Send(c, 0x0100 /*WM_KEYDOWN*/, (int)key, 0);
			Send(c, 0x0101 /*WM_KEYUP*/, (int)key, 0);
		}

		public static void Type(Control c, string text)
		{
			foreach (char ch in text)
				Send(c, 0x0102 /*WM_CHAR*/, ch, 0);
		}

		public static void Click(Control c, Point p)
		{
			int lParam = (p.Y << 16) | (p.X & 0xFFFF);
			Send(c, 0x0201 /*WM_LBUTTONDOWN*/, 1, lParam);
			Send(c, 0x0202 /*WM_LBUTTONUP*/, 0, lParam);
		}

		public void Dispose()
		{
			Form.Close();
			Form.Dispose();
			Application.DoEvents();
		}
	}
}
