/*
 * Database source identifiers, with NONE as the zero default and two named sources at 1 and 2.
 */
namespace LandaRen.Core
{
    public enum DatabaseSources
    {
        NONE = 0,
        VSERVER = 1,
        VOICERT = 2,
    }
}
