/*
 * Exposes five ThemeRenderer instances built from the literals 3073 to 3077, which follow the
 * private Base of 3072.
 */
namespace Licensing
{
    internal class OptionCodes
    {
        private const int Base = 3072;
        /// <summary>
        /// Group A covers offsets 1 to 3; the entries are built from literals and do not read these
        /// constants.
        /// </summary>
        public const int GroupA1 = 1;
        public const int GroupA2 = 2;
        public const int GroupA3 = 3;
        public static readonly ThemeRenderer Entry1 = new ThemeRenderer(3073);
        public static readonly ThemeRenderer Entry2 = new ThemeRenderer(3074);
        public static readonly ThemeRenderer Entry3 = new ThemeRenderer(3075);
        public static readonly ThemeRenderer Entry4 = new ThemeRenderer(3076);
        public static readonly ThemeRenderer Entry5 = new ThemeRenderer(3077);
    }
}
