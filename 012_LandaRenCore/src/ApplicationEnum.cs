/*
 * Application codes pinned to explicit integers, so stored values survive reordering; Unknown is
 * the zero default, and All stands apart at 1000.
 */
namespace LandaRen.Core
{
    public enum ApplicationEnum
    {
        Unknown = 0,
        Tracker = 1,
        GaltaTec = 2,
        VoiceOnDemand = 3,
        FaxCertInbound = 4,
        FaxCertArchive = 6,
        FaxCert = 7,
        AutomatedCall = 8,
        MonitoredCall = 9,
        AllCallMonitoring = 10,
        AllCallOnDemand = 11,
        Forms = 12,
        VoiCentral = 13,
        Document = 14,
        QualityManager = 15,
        AudioImport = 16,
        AudioDischarge = 17,
        AudioFaceToFace = 18,
        /// <summary>
        /// All sits well above the per-application codes, leaving room for new codes below it.
        /// </summary>
        All = 1000
    }
}
