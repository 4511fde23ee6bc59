/*
 * Keys for application-wide settings, numbered from 1 so no key equals the enum default of 0.
 */
namespace LandaRen.TraceVoice.Lib
{
    public enum ApplicationSettingsEnum
    {
        HostedWebServiceUrl = 1,
        ProxyType = 2,
        /// <summary>
        /// Members without a value count up from ProxyType = 2, so ProxyServerName is 3 and EtfPath
        /// is 12; inserting a member here renumbers every member after it.
        /// </summary>
        ProxyServerName,
        ProxyUserName,
        ProxyPassword,
        StartupApplication,
        FTPIPAddressOverride,
        FTPUsernameOverride,
        FTPPasswordOverride,
        FTPPortOverride,
        ViewMode,
        EtfPath
    }
}
