// Part of the stand-in for the MultiMedia Soft audio controls (no registry serves them): the PCM WAV
// file handling that the recorder, editor and player stand-ins share.
using System;
using System.IO;
using System.Text;

namespace MultiMediaSoft.Audio
{
    /// <summary>PCM sound held in memory, read from and written to RIFF/WAVE files.</summary>
    internal sealed class WaveData
    {
        public int Frequency;
        public short Channels;
        public short BitsPerSample;
        public byte[] Pcm = new byte[0];

        public int BlockAlign
        {
            get { return Channels * BitsPerSample / 8; }
        }

        public int DurationMs
        {
            get { return BytesToMs(Pcm.Length); }
        }

        public int BytesToMs(long bytes)
        {
            return (int)(bytes / BlockAlign * 1000L / Frequency);
        }

        public long MsToBytes(long ms)
        {
            return ms * Frequency / 1000L * BlockAlign;
        }

        /// <summary>Reads a PCM WAV file whatever its extension; throws InvalidDataException for anything else.</summary>
        public static WaveData Read(string path)
        {
            using (var reader = new BinaryReader(File.OpenRead(path)))
            {
                if (reader.BaseStream.Length < 12 || Encoding.ASCII.GetString(reader.ReadBytes(4)) != "RIFF")
                {
                    throw new InvalidDataException("Not a RIFF file: " + path);
                }
                reader.ReadInt32();
                if (Encoding.ASCII.GetString(reader.ReadBytes(4)) != "WAVE")
                {
                    throw new InvalidDataException("Not a WAVE file: " + path);
                }
                WaveData wave = null;
                while (reader.BaseStream.Position + 8 <= reader.BaseStream.Length)
                {
                    string chunk = Encoding.ASCII.GetString(reader.ReadBytes(4));
                    int size = reader.ReadInt32();
                    long next = reader.BaseStream.Position + size + (size & 1);
                    if (chunk == "fmt ")
                    {
                        if (reader.ReadInt16() != 1)
                        {
                            throw new InvalidDataException("Only PCM WAV files are supported: " + path);
                        }
                        wave = new WaveData { Channels = reader.ReadInt16(), Frequency = reader.ReadInt32() };
                        reader.ReadInt32();
                        reader.ReadInt16();
                        wave.BitsPerSample = reader.ReadInt16();
                    }
                    else if (chunk == "data")
                    {
                        if (wave == null)
                        {
                            break;
                        }
                        wave.Pcm = reader.ReadBytes(size);
                        return wave;
                    }
                    reader.BaseStream.Position = next;
                }
                throw new InvalidDataException("WAVE file without format or data: " + path);
            }
        }

        public static void WriteHeader(BinaryWriter writer, int frequency, short channels, short bitsPerSample, int dataLength)
        {
            short blockAlign = (short)(channels * bitsPerSample / 8);
            writer.Write(Encoding.ASCII.GetBytes("RIFF"));
            writer.Write(36 + dataLength);
            writer.Write(Encoding.ASCII.GetBytes("WAVEfmt "));
            writer.Write(16);
            writer.Write((short)1);
            writer.Write(channels);
            writer.Write(frequency);
            writer.Write(frequency * blockAlign);
            writer.Write(blockAlign);
            writer.Write(bitsPerSample);
            writer.Write(Encoding.ASCII.GetBytes("data"));
            writer.Write(dataLength);
        }

        public void Write(string path)
        {
            using (var writer = new BinaryWriter(File.Create(path)))
            {
                WriteHeader(writer, Frequency, Channels, BitsPerSample, Pcm.Length);
                writer.Write(Pcm);
            }
        }

        /// <summary>The part from startMs to endMs (-1: to the end).</summary>
        public WaveData Range(int startMs, int endMs)
        {
            long start = Math.Min(MsToBytes(Math.Max(startMs, 0)), Pcm.Length);
            long end = endMs < 0 ? Pcm.Length : Math.Min(MsToBytes(endMs), Pcm.Length);
            var part = new WaveData { Frequency = Frequency, Channels = Channels, BitsPerSample = BitsPerSample, Pcm = new byte[Math.Max(end - start, 0)] };
            Array.Copy(Pcm, start, part.Pcm, 0, part.Pcm.Length);
            return part;
        }

        /// <summary>This sound with the other one, of the same rate and channels, added at its end, in this sound's sample size.</summary>
        public WaveData Append(WaveData other)
        {
            WaveData tail = other.ConvertTo(BitsPerSample);
            var joined = new WaveData { Frequency = Frequency, Channels = Channels, BitsPerSample = BitsPerSample, Pcm = new byte[Pcm.Length + tail.Pcm.Length] };
            Array.Copy(Pcm, joined.Pcm, Pcm.Length);
            Array.Copy(tail.Pcm, 0, joined.Pcm, Pcm.Length, tail.Pcm.Length);
            return joined;
        }

        /// <summary>Converts the sample size (8 or 16 bits); rate and channels stay.</summary>
        public WaveData ConvertTo(short bitsPerSample)
        {
            if (bitsPerSample == BitsPerSample)
            {
                return this;
            }
            var result = new WaveData { Frequency = Frequency, Channels = Channels, BitsPerSample = bitsPerSample };
            long frames = Pcm.Length / BlockAlign;
            result.Pcm = new byte[frames * result.BlockAlign];
            for (long i = 0; i < frames; i++)
            {
                for (int c = 0; c < Channels; c++)
                {
                    result.SetSample(i, c, Sample(i, c));
                }
            }
            return result;
        }

        private double Sample(long frame, int channel)
        {
            long offset = frame * BlockAlign + channel * BitsPerSample / 8;
            return BitsPerSample == 8 ? (Pcm[offset] - 128) / 128.0 : BitConverter.ToInt16(Pcm, (int)offset) / 32768.0;
        }

        public void SetSample(long frame, int channel, double value)
        {
            long offset = frame * BlockAlign + channel * BitsPerSample / 8;
            value = Math.Max(-1.0, Math.Min(1.0, value));
            if (BitsPerSample == 8)
            {
                Pcm[offset] = (byte)Math.Round(128 + value * 127);
            }
            else
            {
                short sample = (short)Math.Round(value * 32767);
                Pcm[offset] = (byte)(sample & 0xFF);
                Pcm[offset + 1] = (byte)((sample >> 8) & 0xFF);
            }
        }
    }
}
