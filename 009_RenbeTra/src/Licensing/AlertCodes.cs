/*
 * Holds nine ThemeRenderer instances in static readonly fields, so each is created once during
 * type initialization and every reader gets the same object. Each is built from a private base of
 * 4864 plus a small offset.
 */
namespace Licensing
{
    internal class AlertCodes
    {
        private const int Base = 4864;
        /// <summary>
        /// Entry1 is built from 4864 + 1 = 4865, and Entry2 through Entry8 each add one more,
        /// ending at 4872.
        /// </summary>
        public static readonly ThemeRenderer Entry1 = new ThemeRenderer(Base + 1);
        public static readonly ThemeRenderer Entry2 = new ThemeRenderer(Base + 2);
        public static readonly ThemeRenderer Entry3 = new ThemeRenderer(Base + 3);
        public static readonly ThemeRenderer Entry4 = new ThemeRenderer(Base + 4);
        public static readonly ThemeRenderer Entry5 = new ThemeRenderer(Base + 5);
        public static readonly ThemeRenderer Entry6 = new ThemeRenderer(Base + 6);
        public static readonly ThemeRenderer Entry7 = new ThemeRenderer(Base + 7);
        public static readonly ThemeRenderer Entry8 = new ThemeRenderer(Base + 8);
        public static readonly ThemeRenderer Entry9 = new ThemeRenderer(Base + 1);
    }
}
