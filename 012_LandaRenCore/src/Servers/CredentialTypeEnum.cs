/*
 * Two credential kinds for servers: DataRW is 0 and FTP is 1.
 */
namespace LandaRen.Core.Servers
{
    public enum CredentialTypeEnum
    {
        DataRW,
        FTP
    }
}
