/*
 * Builds seven ThemeRenderer instances from a private Base of 5376 plus 1 to 7, each created once
 * and shared.
 */
namespace Licensing
{
    internal class SessionCodes
    {
        private const int Base = 5376;
        /// <summary>
        /// Entry1 is 5376 + 1 = 5377, and each later entry adds one, so Entry7 is 5383.
        /// </summary>
        public static readonly ThemeRenderer Entry1 = new ThemeRenderer((Base + 1));
        public static readonly ThemeRenderer Entry2 = new ThemeRenderer((Base + 2));
        public static readonly ThemeRenderer Entry3 = new ThemeRenderer((Base + 3));
        public static readonly ThemeRenderer Entry4 = new ThemeRenderer((Base + 4));
        public static readonly ThemeRenderer Entry5 = new ThemeRenderer((Base + 5));
        public static readonly ThemeRenderer Entry6 = new ThemeRenderer((Base + 6));
        public static readonly ThemeRenderer Entry7 = new ThemeRenderer((Base + 7));
    }
}
