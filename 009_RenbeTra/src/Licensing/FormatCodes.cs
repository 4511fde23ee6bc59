/*
 * Builds six ThemeRenderer instances, each created once and shared, by adding the group A offsets
 * 1 to 6 to a private Base of 5120.
 */
namespace Licensing
{
    internal class FormatCodes
    {
        private const int Base = 5120;
        public const int GroupA1 = 1;
        public const int GroupA2 = 2;
        public const int GroupA3 = 3;
        public const int GroupA4 = 4;
        public const int GroupA5 = 5;
        public const int GroupA6 = 6;
        /// <summary>
        /// Offsets map one to one onto entries, so Entry1 is 5120 + 1 = 5121 and Entry6 is 5126;
        /// editing a GroupA constant moves only the entry with the same number.
        /// </summary>
        public static readonly ThemeRenderer Entry1 = new ThemeRenderer((Base + GroupA1));
        public static readonly ThemeRenderer Entry2 = new ThemeRenderer((Base + GroupA2));
        public static readonly ThemeRenderer Entry3 = new ThemeRenderer((Base + GroupA3));
        public static readonly ThemeRenderer Entry4 = new ThemeRenderer((Base + GroupA4));
        public static readonly ThemeRenderer Entry5 = new ThemeRenderer((Base + GroupA5));
        public static readonly ThemeRenderer Entry6 = new ThemeRenderer((Base + GroupA6));
    }
}
