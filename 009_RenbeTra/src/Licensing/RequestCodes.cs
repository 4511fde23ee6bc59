/*
 * Exposes nine ThemeRenderer instances built from the literals 1025 to 1033, one above a private
 * Base of 1024. Each is created once and shared, and the first is also returned under the name
 * Edit.
 */
namespace Licensing
{
    internal class RequestCodes
    {
        private const int Base = 1024;
        /// <summary>
        /// Group A offsets stop at 7 while the entries run to the ninth value. The entries take
        /// literals, so editing these constants leaves every entry unchanged.
        /// </summary>
        public const int GroupA1 = 1;
        public const int GroupA2 = 2;
        public const int GroupA3 = 3;
        public const int GroupA4 = 4;
        public const int GroupA5 = 5;
        public const int GroupA6 = 6;
        public const int GroupA7 = 7;
        public static readonly ThemeRenderer Entry1 = new ThemeRenderer(1025);
        public static readonly ThemeRenderer Entry2 = new ThemeRenderer(1026);
        public static readonly ThemeRenderer Entry3 = new ThemeRenderer(1027);
        public static readonly ThemeRenderer Entry4 = new ThemeRenderer(1028);
        public static readonly ThemeRenderer Entry5 = new ThemeRenderer(1029);
        public static readonly ThemeRenderer Entry6 = new ThemeRenderer(1030);
        public static readonly ThemeRenderer Entry7 = new ThemeRenderer(1031);
        public static readonly ThemeRenderer Entry8 = new ThemeRenderer(1032);
        public static readonly ThemeRenderer Entry9 = new ThemeRenderer(1033);
        // Theme part names CustomDrawManager reads.
        public static ThemeRenderer Edit { get { return Entry1; } }
    }
}
