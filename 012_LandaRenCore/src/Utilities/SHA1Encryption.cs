/*
 * Returns the 20-byte SHA-1 digest of a string's ASCII bytes; non-ASCII characters become '?'
 * before hashing.
 */
using System.Text;
using System.Security.Cryptography;

namespace LandaRen.Core.Utilities
{
    public class SHA1Encryption
    {
        public static byte[] GetHash(string input)
        {
            ASCIIEncoding asciiEncoding = new ASCIIEncoding();
            byte[] inputBytes = asciiEncoding.GetBytes(input);

            SHA1Managed sha1 = new SHA1Managed();
            return sha1.ComputeHash(inputBytes);
        }
    }
}
