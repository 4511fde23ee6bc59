namespace Licensing
{
    using System;
    using System.Security.Cryptography;
    using System.Text;

    internal class CryptoHelper
    {
        internal static byte[] ComputeHash(string text, uint algorithmId)
        {
            if (CodecUtilities.IsNullOrEmpty(text))
            {
                return null;
            }
            byte[] bytes = Encoding.UTF8.GetBytes(text);
            return ComputeHash(bytes, algorithmId);
        }

        internal static byte[] ComputeHash(byte[] data, uint algorithmId)
        {
            byte[][] blocks = new byte[][] { data };
            return ComputeHash(blocks, algorithmId);
        }

        internal static byte[] ComputeHash(byte[][] blocks, uint algorithmId)
        {
            byte[] hash = null;
            if (algorithmId == 0x8004)
            {
                HashAlgorithm algorithm = SHA1.Create();
                foreach (byte[] block in blocks)
                {
                    algorithm.TransformBlock(block, 0, block.Length, block, 0);
                }
                algorithm.TransformFinalBlock(blocks[0], 0, 0);
                hash = algorithm.Hash;
            }
            else
            {
                HashAccumulator accumulator = new HashAccumulator();
                hash = new byte[0x10];
                foreach (byte[] block in blocks)
                {
                    accumulator.Update(block, 0, block.Length);
                }
                accumulator.Finish(hash, 0);
            }
            return hash;
        }

        internal static bool VerifyKeyContainer(AssemblyReference reference, byte[] payload)
        {
            int blockLength = ReadBlockLength(payload);
            byte[] keyBytes = (blockLength == 0x40) ? CodecUtilities.DecodeBase32(reference.LicenseKey) : Convert.FromBase64String(reference.LicenseKey);
            uint dataLength = (uint)(keyBytes.Length - (blockLength / 8));
            byte[] data = new byte[(int)dataLength];
            Buffer.BlockCopy(keyBytes, 0, data, 0, data.Length);
            byte[] mac = new byte[(int)((uint)(keyBytes.Length - ((int)dataLength)))];
            Buffer.BlockCopy(keyBytes, (int)dataLength, mac, 0, mac.Length);
            bool valid = VerifyMac(data, mac, payload);
            if (valid)
            {
                reference.SetKeyData(data);
            }
            return valid;
        }

        internal static bool VerifyMac(byte[] data, byte[] mac, byte[] payload)
        {
            byte[] decrypted = CipherProvider.Decrypt(mac, payload);
            byte[] digest = null;
            digest = (ReadBlockLength(payload) <= 0x80) ? ShortenHash(data) : ComputeHash(data, 0x8003);
            for (int index = 0; index < digest.Length; index++)
            {
                if (digest[index] != 0)
                {
                    break;
                }
                digest[index] = (byte) (index + 1);
            }
            bool equal = CodecUtilities.RangesEqual(decrypted, 0, digest, 0, digest.Length);
            return equal;
        }

        internal static byte[] GenerateRandomBytes(int count)
        {
            byte[] bytes = new byte[(int)((uint)count)];
            new RNGCryptoServiceProvider().GetNonZeroBytes(bytes);
            return bytes;
        }

        internal static int ReadBlockLength(byte[] payload)
        {
            return (BitConverter.ToInt16(payload, 1) * 2);
        }

        internal static string ConcatenateToBase64(byte[] data, byte[] mac)
        {
            byte[] combined = new byte[(int)((uint)(data.Length + mac.Length))];
            data.CopyTo(combined, 0);
            mac.CopyTo(combined, data.Length);
            return Convert.ToBase64String(combined);
        }

        internal static string ComputeTextDigest(byte[] data, byte[] mac)
        {
            byte[] combined = new byte[(int)((uint)(data.Length + mac.Length))];
            data.CopyTo(combined, 0);
            mac.CopyTo(combined, data.Length);
            string text = CodecUtilities.EncodeBase32(combined);
            text = CodecUtilities.ChunkWithSeparator(text, StringTable.ReadString(0x1a4b), 4);
            return text;
        }

        private static byte[] ShortenHash(byte[] data)
        {
            byte[] hash = ComputeHash(data, 0x8003);
            byte[] shortened = new byte[7];
            int target = 0;
            int source = 0;
            while (source < (hash.Length - 2))
            {
                shortened[target++] = hash[source];
                source += 2;
            }
            return shortened;
        }

        internal static byte[] DeriveKeyBytes(byte[] payload, byte[] data)
        {
            byte[] digest = null;
            digest = (ReadBlockLength(payload) <= 0x80) ? ShortenHash(data) : ComputeHash(data, 0x8003);
            int index = 0;
            while (index < digest.Length)
            {
                if (digest[index] != 0)
                {
                    break;
                }
                digest[index] = (byte)(index + 1);
                index++;
            }
            byte[] result = CipherProvider.Encrypt(digest, payload);
            return result;
        }

        internal static byte[] ParsePayload(byte[] payload)
        {
            PayloadReader reader = PayloadReader.Parse(payload);
            return reader.ReadData();
        }
    }
}
