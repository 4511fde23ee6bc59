// Stand-in for WebSupergoo.ABCpdf8.XSettings: the library's licence settings. The stand-in holds no
// licence engine and knows no valid key, so it installs no licence: every key is refused.
namespace WebSupergoo.ABCpdf8
{
    public static class XSettings
    {
        /// <summary>Installs a redistribution licence key; refused here (False), nothing is installed.</summary>
        public static bool InstallRedistributionLicense(string license)
        {
            return false;
        }
    }
}
