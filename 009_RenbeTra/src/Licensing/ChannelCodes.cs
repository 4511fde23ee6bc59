/*
 * Exposes four ThemeRenderer instances built from the literals 2817 to 2820. Each is created once
 * and shared, and the values run on from the private Base of 2816.
 */
namespace Licensing
{
    internal class ChannelCodes
    {
        private const int Base = 2816;
        public static readonly ThemeRenderer Entry1 = new ThemeRenderer(2817);
        public static readonly ThemeRenderer Entry2 = new ThemeRenderer(2818);
        public static readonly ThemeRenderer Entry3 = new ThemeRenderer(2819);
        public static readonly ThemeRenderer Entry4 = new ThemeRenderer(2820);
    }
}
