using System;
using System.Windows.Forms;

namespace RenbeTra.SmartFieldPackEditor
{
	/// <summary>
	/// Why a drop-down must be closed: it lost the focus (to WndTakingFocus), or it is closed by
	/// the user, its value to be kept (ToBeValidated) or not.
	/// </summary>
	public class ControlStateEventArgs : EventArgs
	{
		private bool reasonLostFocus;
		private Control wndTakingFocus;
		private bool toBeValidated;

		public ControlStateEventArgs(bool reasonLostFocus, Control wndTakingFocus)
		{
			this.reasonLostFocus = reasonLostFocus;
			this.wndTakingFocus = wndTakingFocus;
		}

		public ControlStateEventArgs(bool toBeValidated)
		{
			this.toBeValidated = toBeValidated;
		}

		public bool ReasonLostFocus
		{
			get { return reasonLostFocus; }
		}

		public Control WndTakingFocus
		{
			get { return wndTakingFocus; }
		}

		public bool ToBeValidated
		{
			get { return toBeValidated; }
		}
	}
}
