/*
 * Extension methods that sort an ApplicationEnum value into audio, fax and image groups by
 * matching it against fixed case lists. The groups overlap: every fax type is also an image type,
 * so callers testing both should check IsFax first if fax needs its own handling.
 */
namespace LandaRen.Core
{
    public static class Enumerations
    {
        public static bool IsAudio(this ApplicationEnum transactionType)
        {
            switch (transactionType)
            {
                case ApplicationEnum.VoiceOnDemand:
                case ApplicationEnum.AutomatedCall:
                case ApplicationEnum.MonitoredCall:
                case ApplicationEnum.AllCallMonitoring:
                case ApplicationEnum.AllCallOnDemand:
                case ApplicationEnum.VoiCentral:
                case ApplicationEnum.AudioImport:
                case ApplicationEnum.AudioDischarge:
                case ApplicationEnum.AudioFaceToFace:
                    return true;
                // Any value not listed, including members added to the enum later, is reported as
                // not audio; a new audio type must be added here by hand.
                default:
                    return false;
            }
        }

        public static bool IsFax(this ApplicationEnum transactionType)
        {
            switch (transactionType)
            {
                case ApplicationEnum.FaxCertInbound:
                case ApplicationEnum.FaxCert:
                case ApplicationEnum.FaxCertArchive:
                    return true;
                default:
                    return false;
            }
        }

        public static bool IsImage(this ApplicationEnum transactionType)
        {
            switch (transactionType)
            {
                // Holds all three fax cases plus three non-fax types, so IsFax true always implies
                // IsImage true, but not the reverse.
                case ApplicationEnum.GaltaTec:
                case ApplicationEnum.FaxCertInbound:
                case ApplicationEnum.FaxCertArchive:
                case ApplicationEnum.FaxCert:
                case ApplicationEnum.Forms:
                case ApplicationEnum.Document:
                    return true;
                default:
                    return false;
            }
        }
    }
}
