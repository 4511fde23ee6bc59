/*
 * Returns a SHA-256 digest as 64 uppercase hex characters: BitConverter gives "AB-01-..." and the
 * dashes are removed. The one-argument overload hashes ASCII bytes.
 */
using System;
using System.Text;
using System.Security.Cryptography;

namespace LandaRen.Core.Utilities
{
    public class SHA256Encryption
    {
        public static String CalculateSHA256(string text, Encoding enc)
        {
            byte[] buffer = enc.GetBytes(text);
            SHA256Managed cryptoTransformSHA256 = new SHA256Managed();
            string hash = BitConverter.ToString(cryptoTransformSHA256.ComputeHash(buffer)).Replace("-", "");

            return hash;
        }

        public static String CalculateSHA256(string text)
        {
            return CalculateSHA256(text, new ASCIIEncoding());
        }
    }
}
