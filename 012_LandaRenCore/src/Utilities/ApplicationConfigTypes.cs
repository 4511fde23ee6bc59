/*
 * Maps each service or application to the database key of its ApplicationConfig record, so each
 * member's position fixes which record it reads.
 */
namespace LandaRen.Core.Utilities
{
    /// <summary>
    /// Configuration types.  The enum value is the pKey for 
    /// the ApplicationConfig record in the database.
    /// </summary>
    public enum ApplicationConfigTypes
    {
        /// <summary>
        /// Only FaxUtil is set, and later members count on from it: ImageService is 1 and
        /// ClientReceiverService is 25, so inserting or reordering members points them at other
        /// records.
        /// </summary>
        FaxUtil = 0,
        ImageService,
        PrintService,
        ADLStatusAnalyzerService,
        AudioConversionService,
        DataExportService,
        ImportService,
        ReportingService,
        ArchiveService,
        NotificationsService,
        GaltaTecReceiverService,
        GaltaTecWebServices,
        PCCallReceiverService,
        FaxLogicProcessorService,
        GaltaTecNetPrintService,
        SecureSendUploader,
        RightFaxProcessorService,
        XmsService,
        BackgroundTaskService,
        RightFaxCloudProcessorService,
        ScheduledReportProcessorService,
        TwilioTVAAPI,
        TwilioF2FAPI,
        AudioAnalyticsService,
        TraceFaxService,
        ClientReceiverService
    }
}
