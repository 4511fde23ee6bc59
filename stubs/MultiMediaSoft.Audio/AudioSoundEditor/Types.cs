// Part of the stand-in for the MultiMedia Soft AudioSoundEditor control (no registry serves it):
// the enumerations, settings objects and event arguments its callers use.
using System;

namespace AudioSoundEditor
{
    public enum enumErrorCodes
    {
        ERR_NOERROR = 0,
        ERR_GENERIC = -1,
        ERR_FILE_NOT_FOUND = -3,
        ERR_INVALID_FORMAT = -4,
        ERR_INVALID_PATH = -5,
        ERR_NOTHING_LOADED = -6,
        ERR_INVALID_DEVICE = -7,
        /// <summary>A load or export is still under way: call again.</summary>
        ERR_EDITOR_BUSY = -110
    }

    public enum enumLoadingModes
    {
        /// <summary>The loaded file replaces the sound in the editor.</summary>
        LOAD_MODE_NEW = 0,
        /// <summary>The loaded file is added at the end of the sound in the editor.</summary>
        LOAD_MODE_APPEND = 1
    }

    public enum enumEncodingFormats
    {
        ENCODING_FORMAT_NOCHANGE,
        ENCODING_FORMAT_WAV,
        ENCODING_FORMAT_MP3,
        ENCODING_FORMAT_WMA,
        ENCODING_FORMAT_OGG,
        ENCODING_FORMAT_AAC
    }

    public enum enumWmaEncodeModes
    {
        WMA_ENCODE_CBR,
        WMA_ENCODE_VBR_QUALITY,
        WMA_ENCODE_VBR_BITRATE,
        WMA_ENCODE_VBR_PEAK,
        WMA_ENCODE_PROFILE,
        WMA_ENCODE_VOICE
    }

    public enum enumPlaybackStatus
    {
        PLAYBACK_STOPPED,
        PLAYBACK_PLAYING
    }

    /// <summary>Encoder settings of exports; kept, the stand-in always writes PCM WAV.</summary>
    public class EncodeFormatsSettings
    {
        public enumEncodingFormats FormatToUse { get; set; }

        public WmaEncodeSettings WMA { get; } = new WmaEncodeSettings();
    }

    public class WmaEncodeSettings
    {
        public enumWmaEncodeModes EncodeMode { get; set; }
    }

    public class SoundLoadingDoneEventArgs : EventArgs
    {
    }

    public class SoundExportDoneEventArgs : EventArgs
    {
    }
}
