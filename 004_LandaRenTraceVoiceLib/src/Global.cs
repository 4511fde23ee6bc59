/*
 * Declares enumerations with explicit integer values for application kind, proxy mode, recording
 * save state and standard field identifiers.
 */
using LandaRen.Core;

namespace LandaRen.TraceVoice.Lib
{
    public enum ApplicationEnum
    {
        TraceVoice = 0,
        AllCallIndexing = 1
    }

    public enum ProxyEnum
    {
        /// <summary>
        /// Members start at 1, so a default ProxyEnum value of 0 names no member.
        /// </summary>
        None = 1,
        Default = 2,
        Custom = 3,
        CustomAnonymousProxy = 4
    }

    public enum RecordingStatusEnum
    {
        Unsaved = 1,
        SavedOffline = 2,
        Saved = 3
    }

    public enum StandardFieldEnum
    {
        PatientLastName = 1,
        PatientFirstName = 2,
        AccountNumber = 3,
        MedicalRecordNumber = 4,
        DateOfBirth = 5,
        Payer = 6,
        PatientInsuranceID = 7,
        AdmitDate = 8
    }
}
