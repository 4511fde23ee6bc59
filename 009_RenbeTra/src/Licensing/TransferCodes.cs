/*
 * Builds ten ThemeRenderer instances, each created once and shared, from a private Base of 4352
 * plus offsets 1 to 10, giving 4353 through 4362.
 */
namespace Licensing
{
    internal class TransferCodes
    {
        private const int Base = 4352;
        /// <summary>
        /// Only Entry1 and Entry2 read the group A constants; Entry3 onward add literals, so
        /// changing GroupA3 through GroupA5 leaves Entry3 through Entry5 where they are.
        /// </summary>
        public const int GroupA1 = 1;
        public const int GroupA2 = 2;
        public const int GroupA3 = 3;
        public const int GroupA4 = 4;
        public const int GroupA5 = 5;
        public static readonly ThemeRenderer Entry1 = new ThemeRenderer((Base + GroupA1));
        public static readonly ThemeRenderer Entry2 = new ThemeRenderer((Base + GroupA2));
        public static readonly ThemeRenderer Entry3 = new ThemeRenderer((Base + 3));
        public static readonly ThemeRenderer Entry4 = new ThemeRenderer((Base + 4));
        public static readonly ThemeRenderer Entry5 = new ThemeRenderer((Base + 5));
        public static readonly ThemeRenderer Entry6 = new ThemeRenderer((Base + 6));
        public static readonly ThemeRenderer Entry7 = new ThemeRenderer((Base + 7));
        public static readonly ThemeRenderer Entry8 = new ThemeRenderer((Base + 8));
        public static readonly ThemeRenderer Entry9 = new ThemeRenderer((Base + 9));
        /// <summary>
        /// Entry10 is 4352 + 10 = 4362 and has no group constant behind its offset.
        /// </summary>
        public static readonly ThemeRenderer Entry10 = new ThemeRenderer((Base + 10));
    }
}
