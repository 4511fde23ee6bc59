/*
 * Numbers transcription states from 1, so the default value 0 matches no state.
 */
namespace LandaRen.Core.Transcriptions
{
    public enum TranscriptionStatus
    {
        New = 1,
        InProgress = 2,
        WaitingForImport = 3,
        SuccessfulImport = 4,
        FailedToImport = 5,
        FailedToDeliver = 6,
        FailedToSubmit = 7
    }
}
