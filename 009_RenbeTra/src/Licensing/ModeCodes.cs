/*
 * Builds five ThemeRenderer instances from a private Base of 1792 plus the literal offsets 1 to 5,
 * giving 1793 through 1797.
 */
namespace Licensing
{
    internal class ModeCodes
    {
        private const int Base = 1792;
        /// <summary>
        /// These constants hold the same numbers that the entries add, but the entries use
        /// literals, so changing a constant here does not move any entry.
        /// </summary>
        public const int GroupA1 = 1;
        public const int GroupA2 = 2;
        public const int GroupA3 = 3;
        public const int GroupA4 = 4;
        public const int GroupA5 = 5;
        public static readonly ThemeRenderer Entry1 = new ThemeRenderer(Base + 1);
        public static readonly ThemeRenderer Entry2 = new ThemeRenderer(Base + 2);
        public static readonly ThemeRenderer Entry3 = new ThemeRenderer(Base + 3);
        public static readonly ThemeRenderer Entry4 = new ThemeRenderer(Base + 4);
        public static readonly ThemeRenderer Entry5 = new ThemeRenderer(Base + 5);
    }
}
