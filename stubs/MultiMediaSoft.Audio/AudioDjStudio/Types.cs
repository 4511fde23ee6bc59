// Part of the stand-in for the MultiMedia Soft AudioDjStudio control (no registry serves it): the
// enumerations, fader settings and event arguments its callers use.
using System;

namespace AudioDjStudio
{
    public enum enumErrorCodes
    {
        ERR_NOERROR = 0,
        ERR_GENERIC = -1,
        ERR_NOT_INITIALIZED = -2,
        ERR_INVALID_PLAYER = -3,
        ERR_INVALID_DEVICE = -4,
        ERR_FILE_NOT_FOUND = -5,
        ERR_INVALID_FORMAT = -6,
        ERR_NOTHING_LOADED = -7
    }

    public enum enumPlayerStatus
    {
        SOUND_NONE,
        SOUND_STOPPED,
        SOUND_PLAYING,
        SOUND_PAUSED
    }

    /// <summary>Cross-fade settings between players; kept only.</summary>
    [Serializable]
    public class FaderObject
    {
    }

    public class PlayerEventArgs : EventArgs
    {
        public short nPlayerIndex;

        public PlayerEventArgs(short playerIndex)
        {
            nPlayerIndex = playerIndex;
        }
    }
}
