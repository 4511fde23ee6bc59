/*
 * Builds three shared ThemeRenderer instances from a private Base of 4096 plus 1, 2 and 3, giving
 * 4097 to 4099.
 */
namespace Licensing
{
    internal class SignalCodes
    {
        private const int Base = 4096;
        public static readonly ThemeRenderer Entry1 = new ThemeRenderer((Base + 1));
        public static readonly ThemeRenderer Entry2 = new ThemeRenderer((Base + 2));
        public static readonly ThemeRenderer Entry3 = new ThemeRenderer((Base + 3));
    }
}
