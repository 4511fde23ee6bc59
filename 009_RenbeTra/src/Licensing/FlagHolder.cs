/*
 * Wraps one immutable boolean as an ElementBase and exposes it read-only through Flag.
 */
namespace Licensing
{
	internal class FlagHolder : ElementBase {
		readonly bool flag;
		internal FlagHolder(bool flag)
		{
			this.flag = flag;
		}
		internal bool Flag
		{
			get
			{
				return flag;
			}
		}
	}
}
