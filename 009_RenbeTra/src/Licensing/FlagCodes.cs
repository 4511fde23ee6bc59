/*
 * Builds four ThemeRenderer instances from a private Base of 3584 plus 1 to 4, and exposes the
 * first two through named properties that return the same instances.
 */
namespace Licensing
{
    internal class FlagCodes
    {
        private const int Base = 3584;
        public const int GroupA1 = 1;
        public const int GroupA2 = 2;
        public const int GroupA3 = 3;
        public const int GroupA4 = 4;
        public static readonly ThemeRenderer Entry1 = new ThemeRenderer((Base + GroupA1));
        public static readonly ThemeRenderer Entry2 = new ThemeRenderer((Base + GroupA2));
        /// <summary>
        /// Entry3 and Entry4 add literal offsets equal to GroupA3 and GroupA4, giving 3587 and
        /// 3588.
        /// </summary>
        public static readonly ThemeRenderer Entry3 = new ThemeRenderer((Base + 3));
        public static readonly ThemeRenderer Entry4 = new ThemeRenderer((Base + 4));
        // Theme part names CustomDrawManager reads.
        public static ThemeRenderer SpinUp { get { return Entry1; } }
        /// <summary>
        /// SpinDown returns Entry2, which is built from 3584 + 2 = 3586.
        /// </summary>
        public static ThemeRenderer SpinDown { get { return Entry2; } }
    }
}
