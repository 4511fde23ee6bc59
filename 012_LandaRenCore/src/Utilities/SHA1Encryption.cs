using System.Text;
using System.Security.Cryptography;

namespace LandaRen.Core.Utilities
{
    public class SHA1Encryption
    {
        public static byte[] GetHash(string input)
        {
            // ASCII encoding turns each non-ASCII character into '?' before hashing.
            ASCIIEncoding AE = new ASCIIEncoding();
            byte[] arrBytes = AE.GetBytes(input);

            SHA1Managed arrSHA1 = new SHA1Managed();
            // Returns the raw 20-byte digest, not text.
            return arrSHA1.ComputeHash(arrBytes);
        }
    }
}
