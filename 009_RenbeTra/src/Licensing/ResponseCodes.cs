/*
 * Declares seven lettered groups of small offsets under a private Base of 1280 and builds twelve
 * ThemeRenderer instances from the literals 1281 to 1292. The entries do not reference the group
 * constants, so their values stay fixed whatever the offsets are set to.
 */
namespace Licensing
{
    internal class ResponseCodes
    {
        private const int Base = 1280;
        public const int GroupA1 = 1;
        public const int GroupA2 = 2;
        public const int GroupA3 = 3;
        /// <summary>
        /// Each group letter restarts at 1, so for example GroupB1, GroupD1 and GroupG1 all equal 1
        /// and a bare number cannot identify its group.
        /// </summary>
        public const int GroupB1 = 1;
        public const int GroupB2 = 2;
        public const int GroupB3 = 3;
        public const int GroupB4 = 4;
        public const int GroupB5 = 5;
        public const int GroupB6 = 6;
        public const int GroupC1 = 1;
        public const int GroupC2 = 2;
        public const int GroupC3 = 3;
        public const int GroupD1 = 1;
        public const int GroupD2 = 2;
        public const int GroupD3 = 3;
        public const int GroupE1 = 1;
        public const int GroupE2 = 2;
        public const int GroupE3 = 3;
        public const int GroupF1 = 1;
        public const int GroupF2 = 2;
        public const int GroupF3 = 3;
        public const int GroupG1 = 1;
        public const int GroupG2 = 2;
        public const int GroupG3 = 3;
        /// <summary>
        /// Entry n is built from 1280 + n, so Entry1 is 1281 and Entry12 is 1292. Each instance is
        /// created once during type initialization and shared by every reader.
        /// </summary>
        public static readonly ThemeRenderer Entry1 = new ThemeRenderer(1281);
        public static readonly ThemeRenderer Entry2 = new ThemeRenderer(1282);
        public static readonly ThemeRenderer Entry3 = new ThemeRenderer(1283);
        public static readonly ThemeRenderer Entry4 = new ThemeRenderer(1284);
        public static readonly ThemeRenderer Entry5 = new ThemeRenderer(1285);
        public static readonly ThemeRenderer Entry6 = new ThemeRenderer(1286);
        public static readonly ThemeRenderer Entry7 = new ThemeRenderer(1287);
        public static readonly ThemeRenderer Entry8 = new ThemeRenderer(1288);
        public static readonly ThemeRenderer Entry9 = new ThemeRenderer(1289);
        public static readonly ThemeRenderer Entry10 = new ThemeRenderer(1290);
        public static readonly ThemeRenderer Entry11 = new ThemeRenderer(1291);
        public static readonly ThemeRenderer Entry12 = new ThemeRenderer(1292);
    }
}
