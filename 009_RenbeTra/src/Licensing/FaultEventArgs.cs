using System;

namespace Licensing
{
	/// <summary>Arguments of ValueChangedHandler.</summary>
	internal class FaultEventArgs : EventArgs
	{
	}
}
