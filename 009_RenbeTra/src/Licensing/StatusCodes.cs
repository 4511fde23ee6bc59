/*
 * Builds one shared ThemeRenderer from a private Base of 768 plus 1, giving 769, and exposes the
 * same instance again as ComboBox.
 */
namespace Licensing
{
    internal class StatusCodes
    {
        private const int Base = 768;
        /// <summary>
        /// Group A offsets 1 to 4 are declared here, but Entry1 adds a literal 1 rather than
        /// GroupA1.
        /// </summary>
        public const int GroupA1 = 1;
        public const int GroupA2 = 2;
        public const int GroupA3 = 3;
        public const int GroupA4 = 4;
        public static readonly ThemeRenderer Entry1 = new ThemeRenderer(Base + 1);
        // Theme part names CustomDrawManager reads.
        public static ThemeRenderer ComboBox { get { return Entry1; } }
    }
}
