// Part of the stand-in for the MultiMedia Soft AudioSoundRecorder control (no registry serves it):
// the enumerations its callers use.
namespace AudioSoundRecorder
{
    public enum enumRecorderStates
    {
        rstate_notready,
        rstate_ready,
        rstate_recording,
        rstate_paused
    }

    public enum enumErrorCodes
    {
        ERR_NOERROR = 0,
        ERR_GENERIC = -1,
        ERR_NOT_INITIALIZED = -2,
        ERR_INVALID_DEVICE = -3,
        ERR_INVALID_FORMAT = -4,
        ERR_INVALID_PATH = -5,
        ERR_RECORDER_BUSY = -6,
        ERR_NOT_RECORDING = -7
    }

    public enum enumEncodingFormats
    {
        ENCODING_FORMAT_WAV,
        ENCODING_FORMAT_MP3,
        ENCODING_FORMAT_OGG,
        ENCODING_FORMAT_WMA,
        ENCODING_FORMAT_AAC
    }

    public enum enumAacEncodeModes
    {
        AAC_ENCODE_VBR,
        AAC_ENCODE_CBR
    }

    public enum enumMp3EncodeModes
    {
        MP3_ENCODE_CBR,
        MP3_ENCODE_ABR,
        MP3_ENCODE_PRESETS
    }

    public enum enumMp3EncodePresets
    {
        MP3_PRESET_MEDIUM,
        MP3_PRESET_STANDARD,
        MP3_PRESET_EXTREME
    }

    public enum enumOggEncodeModes
    {
        OGG_ENCODE_QUALITY,
        OGG_ENCODE_BITRATE
    }

    public enum enumWmaEncodeModes
    {
        WMA_ENCODE_CBR,
        WMA_ENCODE_VBR_QUALITY
    }
}
