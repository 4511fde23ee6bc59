using System;
using System.Drawing;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace RenbeTra.SmartFieldPackEditor
{
	/// <summary>
	/// Window constants, structures and calls used by the editors. Text is drawn and measured with
	/// TextRenderer, and the window calls are done on the Windows Forms controls themselves, so
	/// they also run where user32 is not present (Mono).
	/// </summary>
	internal class Win32Calls
	{
		#region Constants
		public const int DT_LEFT = 0x0;
		public const int DT_CENTER = 0x1;
		public const int DT_RIGHT = 0x2;
		public const int DT_VCENTER = 0x4;
		public const int DT_SINGLELINE = 0x20;
		public const int DT_RTLREADING = 0x20000;

		public const int WM_KEYDOWN = 0x0100;
		public const int WM_SYSKEYDOWN = 0x0104;
		public const int WM_LBUTTONDOWN = 0x0201;
		public const int WM_LBUTTONUP = 0x0202;

		public const int WS_BORDER = 0x00800000;
		public const uint WS_POPUP = 0x80000000;
		public const int WS_EX_TOPMOST = 0x00000008;
		public const int WS_EX_TOOLWINDOW = 0x00000080;
		public const int WS_EX_CLIENTEDGE = 0x00000200;

		public enum DT
		{
			LEFT = DT_LEFT,
			CENTER = DT_CENTER,
			RIGHT = DT_RIGHT,
			VCENTER = DT_VCENTER,
			SINGLELINE = DT_SINGLELINE,
			RTLREADING = DT_RTLREADING
		}

		public enum DrawTextFormats
		{
			DT_LEFT = Win32Calls.DT_LEFT,
			DT_CENTER = Win32Calls.DT_CENTER,
			DT_RIGHT = Win32Calls.DT_RIGHT,
			DT_VCENTER = Win32Calls.DT_VCENTER,
			DT_SINGLELINE = Win32Calls.DT_SINGLELINE,
			DT_RTLREADING = Win32Calls.DT_RTLREADING
		}

		public class WM
		{
			public const int SETREDRAW = 0x000B;
		}

		[Flags]
		public enum SWP : uint
		{
			NOSIZE = 0x0001,
			NOMOVE = 0x0002,
			NOZORDER = 0x0004,
			NOACTIVATE = 0x0010,
			DRAWFRAME = 0x0020
		}
		#endregion

		#region Structures
		[StructLayout(LayoutKind.Sequential)]
		public struct RECT
		{
			public int Left, Top, Right, Bottom;
		}

		[StructLayout(LayoutKind.Sequential)]
		public struct NCCALCSIZE_PARAMS
		{
			public RECT rgrc0, rgrc1, rgrc2;
			public IntPtr lppos;
		}
		#endregion

		#region Native calls (caught where the platform lacks them)
		[DllImport("user32.dll", EntryPoint = "GetWindowDC")]
		private static extern IntPtr NativeGetWindowDC(IntPtr hWnd);
		[DllImport("user32.dll", EntryPoint = "ReleaseDC")]
		private static extern int NativeReleaseDC(IntPtr hWnd, IntPtr hDC);
		[DllImport("user32.dll", EntryPoint = "SetWindowPos")]
		private static extern bool NativeSetWindowPos(IntPtr hWnd, IntPtr hWndInsertAfter, int x, int y, int cx, int cy, uint flags);

		/// <summary>Mono answers some user32 calls with stubs of its own; there the managed path is taken.</summary>
		private static readonly bool IsMono = Type.GetType("Mono.Runtime") != null;

		/// <summary>Device context of the whole window; IntPtr.Zero where there is none to have.</summary>
		public static IntPtr GetWindowDC(IntPtr hWnd)
		{
			if (IsMono)
				return IntPtr.Zero;
			try { return NativeGetWindowDC(hWnd); }
			catch (DllNotFoundException) { return IntPtr.Zero; }
			catch (EntryPointNotFoundException) { return IntPtr.Zero; }
		}

		public static int ReleaseDC(IntPtr hWnd, IntPtr hDC)
		{
			if (hDC == IntPtr.Zero || IsMono)
				return 0;
			try { return NativeReleaseDC(hWnd, hDC); }
			catch (DllNotFoundException) { return 0; }
			catch (EntryPointNotFoundException) { return 0; }
		}

		/// <summary>Asks the window to recompute its frame; without user32 the control is laid out and redrawn.</summary>
		public static bool SetWindowPos(IntPtr hWnd, IntPtr hWndInsertAfter, int x, int y, int cx, int cy, SWP flags)
		{
			if (!IsMono)
			{
				try { return NativeSetWindowPos(hWnd, hWndInsertAfter, x, y, cx, cy, (uint)flags); }
				catch (DllNotFoundException) { }
				catch (EntryPointNotFoundException) { }
			}
			Control control = Control.FromHandle(hWnd);
			if (control != null)
			{
				control.PerformLayout();
				control.Invalidate();
			}
			return control != null;
		}
		#endregion

		#region Managed calls
		/// <summary>Hands the message to the window procedure of the control that owns the handle.</summary>
		public static IntPtr SendMessage(IntPtr hWnd, int msg, IntPtr wParam, IntPtr lParam)
		{
			Control control = Control.FromHandle(hWnd);
			if (control == null)
				return IntPtr.Zero;
			Message m = Message.Create(hWnd, msg, wParam, lParam);
			if (msg == WM.SETREDRAW)
			{
				// Redraw is switched back on with a refresh of the whole control.
				if (wParam != IntPtr.Zero)
					control.Invalidate(true);
				return IntPtr.Zero;
			}
			MethodInfo wndProc = typeof(Control).GetMethod("WndProc", BindingFlags.Instance | BindingFlags.NonPublic);
			object[] args = new object[] { m };
			wndProc.Invoke(control, args);
			return ((Message)args[0]).Result;
		}

		public static bool IsChild(IntPtr hWndParent, IntPtr hWnd)
		{
			Control parent = Control.FromHandle(hWndParent);
			Control control = Control.FromHandle(hWnd);
			if (parent == null || control == null)
				return false;
			for (Control c = control.Parent; c != null; c = c.Parent)
				if (c == parent)
					return true;
			return false;
		}

		/// <summary>Screen rectangle of the window, borders included.</summary>
		public static int GetWindowRect(IntPtr hWnd, ref RECT rect)
		{
			Control control = Control.FromHandle(hWnd);
			if (control == null)
				return 0;
			Rectangle r = control.Parent != null ? control.Parent.RectangleToScreen(control.Bounds) : control.Bounds;
			rect.Left = r.Left;
			rect.Top = r.Top;
			rect.Right = r.Right;
			rect.Bottom = r.Bottom;
			return 1;
		}

		/// <summary>RDW_INVALIDATE (1) marks the window for repaint, RDW_UPDATENOW (256) paints it at once.</summary>
		public static bool RedrawWindow(IntPtr hWnd, IntPtr lprcUpdate, IntPtr hrgnUpdate, int flags)
		{
			Control control = Control.FromHandle(hWnd);
			if (control == null)
				return false;
			if ((flags & 1) != 0)
				control.Invalidate();
			if ((flags & 256) != 0)
				control.Update();
			return true;
		}

		public static int MakeLong(int low, int high)
		{
			return (high << 16) | (low & 0xFFFF);
		}

		/// <summary>Waits up to the timeout for input; the caller pumps the messages itself.</summary>
		public static int MsgWaitForMultipleObjects(int nCount, IntPtr pHandles, bool bWaitAll, int dwMilliseconds, int dwWakeMask)
		{
			System.Threading.Thread.Sleep(Math.Min(dwMilliseconds, 10));
			return 258; // WAIT_TIMEOUT
		}
		#endregion

		#region Text
		public static int DrawText(Graphics graphics, string text, ref Rectangle rect, Font font, Color color, int format)
		{
			return DrawText(graphics, text, ref rect, font, color, (TextFormatFlags)format);
		}

		public static int DrawText(Graphics graphics, string text, ref Rectangle rect, Font font, Color color, TextFormatFlags format)
		{
			if (string.IsNullOrEmpty(text))
				return 0;
			TextRenderer.DrawText(graphics, text, font, rect, color, format | TextFormatFlags.NoPrefix | TextFormatFlags.NoPadding | TextFormatFlags.NoClipping);
			return font.Height;
		}

		public static Size GetTextExtent(Graphics graphics, string text, Font font)
		{
			if (string.IsNullOrEmpty(text))
				return new Size(0, font.Height);
			return TextRenderer.MeasureText(graphics, text, font, new Size(int.MaxValue, int.MaxValue), TextFormatFlags.NoPrefix | TextFormatFlags.NoPadding | TextFormatFlags.SingleLine);
		}

		public static Size GetTextExtentExt(Graphics graphics, string text, Font font, out int fit, out int dx)
		{
			Size size = GetTextExtent(graphics, text, font);
			fit = text == null ? 0 : text.Length;
			dx = size.Width;
			return size;
		}
		#endregion
	}
}
