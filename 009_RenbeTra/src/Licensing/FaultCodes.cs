/*
 * Defines four groups of offset constants under a private Base of 256 and builds five
 * ThemeRenderer instances by adding the group A offsets to that base. The two named properties
 * return existing entries rather than new instances, so a caller reading PushButton or CheckBox
 * gets the same object as Entry1 or Entry3.
 */
namespace Licensing
{
    internal class FaultCodes
    {
        private const int Base = 256;
        /// <summary>
        /// Group A offsets 1 to 5 feed Entry1 to Entry5, so changing one changes the value its
        /// entry is built from; for example, Base + GroupA3 = 259.
        /// </summary>
        public const int GroupA1 = 1;
        public const int GroupA2 = 2;
        public const int GroupA3 = 3;
        public const int GroupA4 = 4;
        public const int GroupA5 = 5;
        /// <summary>
        /// Groups B, C and D restart at 1 and repeat group A's values, so they cannot be told apart
        /// by number.
        /// </summary>
        public const int GroupB1 = 1;
        public const int GroupB2 = 2;
        public const int GroupB3 = 3;
        public const int GroupB4 = 4;
        public const int GroupB5 = 5;
        public const int GroupB6 = 6;
        public const int GroupB7 = 7;
        public const int GroupB8 = 8;
        public const int GroupC1 = 1;
        public const int GroupC2 = 2;
        public const int GroupC3 = 3;
        public const int GroupC4 = 4;
        public const int GroupC5 = 5;
        public const int GroupC6 = 6;
        public const int GroupC7 = 7;
        public const int GroupC8 = 8;
        public const int GroupC9 = 9;
        public const int GroupC10 = 10;
        public const int GroupC11 = 11;
        public const int GroupC12 = 12;
        public const int GroupD1 = 1;
        public const int GroupD2 = 2;
        public static readonly ThemeRenderer Entry1 = new ThemeRenderer((Base + GroupA1));
        public static readonly ThemeRenderer Entry2 = new ThemeRenderer((Base + GroupA2));
        public static readonly ThemeRenderer Entry3 = new ThemeRenderer((Base + GroupA3));
        public static readonly ThemeRenderer Entry4 = new ThemeRenderer((Base + GroupA4));
        public static readonly ThemeRenderer Entry5 = new ThemeRenderer((Base + GroupA5));
        // Theme part names CustomDrawManager reads.
        public static ThemeRenderer PushButton { get { return Entry1; } }
        /// <summary>
        /// CheckBox skips Entry2 and returns Entry3, which is built from 256 + 3 = 259.
        /// </summary>
        public static ThemeRenderer CheckBox { get { return Entry3; } }
    }
}
