/*
 * Declares four lettered groups of small offset constants and four ThemeRenderer instances built
 * from the literals 1537 to 1540. Each instance is created once and shared, and the values start
 * one past the private Base of 1536.
 */
namespace Licensing
{
    internal class EventCodes
    {
        private const int Base = 1536;
        /// <summary>
        /// Each group letter restarts at 1, so equal values occur in different groups and a number
        /// alone does not say which group it came from.
        /// </summary>
        public const int GroupA1 = 1;
        public const int GroupA2 = 2;
        public const int GroupA3 = 3;
        public const int GroupB1 = 1;
        public const int GroupB2 = 2;
        public const int GroupB3 = 3;
        public const int GroupC1 = 1;
        public const int GroupC2 = 2;
        public const int GroupC3 = 3;
        public const int GroupD1 = 1;
        public const int GroupD2 = 2;
        public static readonly ThemeRenderer Entry1 = new ThemeRenderer(1537);
        public static readonly ThemeRenderer Entry2 = new ThemeRenderer(1538);
        public static readonly ThemeRenderer Entry3 = new ThemeRenderer(1539);
        public static readonly ThemeRenderer Entry4 = new ThemeRenderer(1540);
    }
}
