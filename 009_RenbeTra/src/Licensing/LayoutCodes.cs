/*
 * Declares three groups of offsets under a private Base of 3328 and builds ten ThemeRenderer
 * instances from the first ten group A offsets. The ScrollBar property returns Entry1 itself, so
 * it shares that instance rather than creating another.
 */
namespace Licensing
{
    internal class LayoutCodes
    {
        private const int Base = 3328;
        /// <summary>
        /// Group A runs from 1 to 16, and the entries built here take GroupA1 through GroupA10,
        /// giving values 3329 to 3338.
        /// </summary>
        public const int GroupA1 = 1;
        public const int GroupA2 = 2;
        public const int GroupA3 = 3;
        public const int GroupA4 = 4;
        public const int GroupA5 = 5;
        public const int GroupA6 = 6;
        public const int GroupA7 = 7;
        public const int GroupA8 = 8;
        public const int GroupA9 = 9;
        public const int GroupA10 = 10;
        public const int GroupA11 = 11;
        public const int GroupA12 = 12;
        public const int GroupA13 = 13;
        public const int GroupA14 = 14;
        public const int GroupA15 = 15;
        public const int GroupA16 = 16;
        /// <summary>
        /// Groups B and C restart at 1, so GroupA2, GroupB2 and GroupC2 all hold the value 2 and a
        /// bare number does not identify its group.
        /// </summary>
        public const int GroupB1 = 1;
        public const int GroupB2 = 2;
        public const int GroupB3 = 3;
        public const int GroupB4 = 4;
        public const int GroupC1 = 1;
        public const int GroupC2 = 2;
        public static readonly ThemeRenderer Entry1 = new ThemeRenderer((Base + GroupA1));
        public static readonly ThemeRenderer Entry2 = new ThemeRenderer((Base + GroupA2));
        public static readonly ThemeRenderer Entry3 = new ThemeRenderer((Base + GroupA3));
        public static readonly ThemeRenderer Entry4 = new ThemeRenderer((Base + GroupA4));
        public static readonly ThemeRenderer Entry5 = new ThemeRenderer((Base + GroupA5));
        public static readonly ThemeRenderer Entry6 = new ThemeRenderer((Base + GroupA6));
        public static readonly ThemeRenderer Entry7 = new ThemeRenderer((Base + GroupA7));
        public static readonly ThemeRenderer Entry8 = new ThemeRenderer((Base + GroupA8));
        public static readonly ThemeRenderer Entry9 = new ThemeRenderer((Base + GroupA9));
        /// <summary>
        /// Entry10 is 3328 + 10 = 3338, the highest value built in this class.
        /// </summary>
        public static readonly ThemeRenderer Entry10 = new ThemeRenderer((Base + GroupA10));
        // Theme part names CustomDrawManager reads.
        public static ThemeRenderer ScrollBar { get { return Entry1; } }
    }
}
