// Stand-in for the MultiMedia Soft AudioDjStudio control (no registry serves it). There is no sound
// card: each player loads a PCM WAV file (whatever its extension), and "playing" it only runs a clock
// over the sound's length, so status, position, pause, seek and the end of the sound behave as a
// player's would. SoundLoaded follows LoadSound, SoundDone comes when a sound has played to its end.
using System;
using System.Diagnostics;
using System.IO;
using System.Threading;
using System.Windows.Forms;
using MultiMediaSoft.Audio;

namespace AudioDjStudio
{
    [System.ComponentModel.DesignerCategory("Code")]
    public class AudioDjStudio : UserControl
    {
        public delegate void PlayerEventHandler(object sender, PlayerEventArgs e);

        public event PlayerEventHandler SoundLoaded;
        public event PlayerEventHandler SoundDone;

        private static readonly string[] OutputDevices = { "Speakers (stand-in)" };

        private readonly SynchronizationContext uiContext = SynchronizationContext.Current;
        private Player[] players = new Player[0];
        private short[] outputVolumes = { 100 };

        public FaderObject Fader { get; set; }

        public enumErrorCodes LastError { get; set; }

        /// <summary>Prepares the given number of players on the output device (-1: the default one).</summary>
        public enumErrorCodes InitSoundSystem(short nPlayers, short nOutputDevice)
        {
            if (nPlayers < 1)
            {
                return Result(enumErrorCodes.ERR_INVALID_PLAYER);
            }
            if (nOutputDevice < -1 || nOutputDevice >= OutputDevices.Length)
            {
                return Result(enumErrorCodes.ERR_INVALID_DEVICE);
            }
            foreach (Player old in players)
            {
                old.Stop();
            }
            players = new Player[nPlayers];
            for (int i = 0; i < nPlayers; i++)
            {
                players[i] = new Player();
            }
            return Result(enumErrorCodes.ERR_NOERROR);
        }

        /// <summary>Volume of the output device in percent (-1: the default device).</summary>
        public enumErrorCodes SetOutputVolume(short nOutputDevice, short nVolume)
        {
            if (nOutputDevice < -1 || nOutputDevice >= OutputDevices.Length)
            {
                return Result(enumErrorCodes.ERR_INVALID_DEVICE);
            }
            outputVolumes[Math.Max(nOutputDevice, (short)0)] = Math.Max((short)0, Math.Min((short)100, nVolume));
            return Result(enumErrorCodes.ERR_NOERROR);
        }

        /// <summary>Loads the file into the player; SoundLoaded follows.</summary>
        public enumErrorCodes LoadSound(short nPlayer, string strPathname)
        {
            Player player;
            enumErrorCodes code = GetPlayer(nPlayer, false, out player);
            if (code != enumErrorCodes.ERR_NOERROR)
            {
                return code;
            }
            if (string.IsNullOrEmpty(strPathname) || !File.Exists(strPathname))
            {
                return Result(enumErrorCodes.ERR_FILE_NOT_FOUND);
            }
            try
            {
                player.Stop();
                player.DurationMs = WaveData.Read(strPathname).DurationMs;
            }
            catch (InvalidDataException)
            {
                return Result(enumErrorCodes.ERR_INVALID_FORMAT);
            }
            player.Status = enumPlayerStatus.SOUND_STOPPED;
            player.OffsetMs = 0;
            EventPost.Post(this, uiContext, () => SoundLoaded?.Invoke(this, new PlayerEventArgs(nPlayer)));
            return Result(enumErrorCodes.ERR_NOERROR);
        }

        public enumErrorCodes PlaySound(short nPlayer)
        {
            Player player;
            enumErrorCodes code = GetPlayer(nPlayer, true, out player);
            if (code != enumErrorCodes.ERR_NOERROR)
            {
                return code;
            }
            if (player.Status == enumPlayerStatus.SOUND_STOPPED)
            {
                player.OffsetMs = 0;
            }
            Start(nPlayer, player);
            return Result(enumErrorCodes.ERR_NOERROR);
        }

        public enumErrorCodes PauseSound(short nPlayer)
        {
            Player player;
            enumErrorCodes code = GetPlayer(nPlayer, true, out player);
            if (code == enumErrorCodes.ERR_NOERROR && player.Status == enumPlayerStatus.SOUND_PLAYING)
            {
                player.OffsetMs = player.PositionMs;
                player.Stop();
                player.Status = enumPlayerStatus.SOUND_PAUSED;
            }
            return code;
        }

        public enumErrorCodes ResumeSound(short nPlayer)
        {
            Player player;
            enumErrorCodes code = GetPlayer(nPlayer, true, out player);
            if (code == enumErrorCodes.ERR_NOERROR && player.Status == enumPlayerStatus.SOUND_PAUSED)
            {
                Start(nPlayer, player);
            }
            return code;
        }

        public enumErrorCodes StopSound(short nPlayer)
        {
            Player player;
            enumErrorCodes code = GetPlayer(nPlayer, true, out player);
            if (code == enumErrorCodes.ERR_NOERROR)
            {
                player.Stop();
                player.OffsetMs = 0;
                player.Status = enumPlayerStatus.SOUND_STOPPED;
            }
            return code;
        }

        /// <summary>Unloads the player's sound.</summary>
        public enumErrorCodes CloseSound(short nPlayer)
        {
            Player player;
            enumErrorCodes code = GetPlayer(nPlayer, false, out player);
            if (code == enumErrorCodes.ERR_NOERROR)
            {
                player.Stop();
                player.OffsetMs = 0;
                player.DurationMs = 0;
                player.Status = enumPlayerStatus.SOUND_NONE;
            }
            return code;
        }

        /// <summary>Moves the player to the position in milliseconds.</summary>
        public enumErrorCodes SeekSound(short nPlayer, int nPositionMs)
        {
            Player player;
            enumErrorCodes code = GetPlayer(nPlayer, true, out player);
            if (code != enumErrorCodes.ERR_NOERROR)
            {
                return code;
            }
            bool playing = player.Status == enumPlayerStatus.SOUND_PLAYING;
            player.Stop();
            player.OffsetMs = Math.Max(0, Math.Min(nPositionMs, player.DurationMs));
            if (playing)
            {
                Start(nPlayer, player);
            }
            else if (player.Status == enumPlayerStatus.SOUND_STOPPED)
            {
                player.Status = enumPlayerStatus.SOUND_PAUSED;
            }
            return code;
        }

        public enumPlayerStatus GetPlayerStatus(short nPlayer)
        {
            return nPlayer >= 0 && nPlayer < players.Length ? players[nPlayer].Status : enumPlayerStatus.SOUND_NONE;
        }

        /// <summary>Length of the player's sound in milliseconds.</summary>
        public int GetSoundDuration(short nPlayer)
        {
            return nPlayer >= 0 && nPlayer < players.Length ? players[nPlayer].DurationMs : 0;
        }

        /// <summary>Position of the player in milliseconds.</summary>
        public int GetCurrentPos(short nPlayer)
        {
            return nPlayer >= 0 && nPlayer < players.Length ? players[nPlayer].PositionMs : 0;
        }

        private void Start(short nPlayer, Player player)
        {
            player.Stop();
            player.Status = enumPlayerStatus.SOUND_PLAYING;
            player.Clock.Restart();
            int id = ++player.PlayId;
            player.EndTimer = new System.Threading.Timer(state => EventPost.Post(this, uiContext, () =>
            {
                if (id == player.PlayId && player.Status == enumPlayerStatus.SOUND_PLAYING)
                {
                    player.Stop();
                    player.OffsetMs = 0;
                    player.Status = enumPlayerStatus.SOUND_STOPPED;
                    SoundDone?.Invoke(this, new PlayerEventArgs(nPlayer));
                }
            }), null, Math.Max(player.DurationMs - player.OffsetMs, 0), Timeout.Infinite);
        }

        private enumErrorCodes GetPlayer(short nPlayer, bool needsSound, out Player player)
        {
            player = null;
            if (players.Length == 0)
            {
                return Result(enumErrorCodes.ERR_NOT_INITIALIZED);
            }
            if (nPlayer < 0 || nPlayer >= players.Length)
            {
                return Result(enumErrorCodes.ERR_INVALID_PLAYER);
            }
            player = players[nPlayer];
            if (needsSound && player.Status == enumPlayerStatus.SOUND_NONE)
            {
                return Result(enumErrorCodes.ERR_NOTHING_LOADED);
            }
            return Result(enumErrorCodes.ERR_NOERROR);
        }

        private enumErrorCodes Result(enumErrorCodes code)
        {
            LastError = code;
            return code;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                foreach (Player player in players)
                {
                    player.Stop();
                }
            }
            base.Dispose(disposing);
        }

        private sealed class Player
        {
            public enumPlayerStatus Status = enumPlayerStatus.SOUND_NONE;
            public int DurationMs;
            public int OffsetMs;
            public int PlayId;
            public readonly Stopwatch Clock = new Stopwatch();
            public System.Threading.Timer EndTimer;

            public int PositionMs
            {
                get { return Status == enumPlayerStatus.SOUND_PLAYING ? (int)Math.Min(OffsetMs + Clock.ElapsedMilliseconds, DurationMs) : OffsetMs; }
            }

            public void Stop()
            {
                Clock.Stop();
                if (EndTimer != null)
                {
                    EndTimer.Dispose();
                    EndTimer = null;
                }
            }
        }
    }
}
