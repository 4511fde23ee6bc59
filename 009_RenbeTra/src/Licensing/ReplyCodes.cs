/*
 * Builds one shared ThemeRenderer from the private Base of 512 plus GroupA1, giving 513.
 */
namespace Licensing
{
    internal class ReplyCodes
    {
        private const int Base = 512;
        public const int GroupA1 = 1;
        public static readonly ThemeRenderer Entry1 = new ThemeRenderer((Base + GroupA1));
    }
}
