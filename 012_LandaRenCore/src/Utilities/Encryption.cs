using System;
using System.Security.Cryptography;
using System.Text;
using System.IO;

namespace LandaRen.Core.Utilities
{
    public class Encryption
    {
        /// <summary>
        /// Encrypt the toEncrypt string using the key and return
        /// the encrypted value
        /// </summary>
        /// <param name="toEncrypt">The original value</param>
        /// <param name="key">The encryption key</param>
        /// <param name="useHashing">Indicates if using the MD5 method</param>
        /// <returns>The encrypted string</returns>
        public static string Encrypt(string toEncrypt, string key, bool useHashing)
        {
            byte[] keyArray;
            var toEncryptArray = Encoding.UTF8.GetBytes(toEncrypt);

            if (useHashing)
            {
                MD5CryptoServiceProvider hashMd5 = new MD5CryptoServiceProvider();
                byte[] keyBytes = Encoding.UTF8.GetBytes(key);
                keyArray = hashMd5.ComputeHash(keyBytes);
                hashMd5.Clear();
            }
            else
            {
                keyArray = Encoding.UTF8.GetBytes(key);
            }

            var tDes = new TripleDESCryptoServiceProvider { Key = keyArray, Mode = CipherMode.ECB, Padding = PaddingMode.PKCS7 };
            var cTransform = tDes.CreateEncryptor();
            var resultArray = cTransform.TransformFinalBlock(toEncryptArray, 0, toEncryptArray.Length);
            tDes.Clear();

            return Convert.ToBase64String(resultArray, 0, resultArray.Length);
        }

        /// <summary>
        /// Encrypt the toEncrypt string using the key and returns
        /// the encrypted value in byte form
        /// </summary>
        /// <param name="toEncrypt">The original value</param>
        /// <param name="key">The encryption key</param>
        /// <returns>The encrypted byte array</returns>
        public static byte[] Encrypt(string toEncrypt, string key)
        {
            byte[] keyArray;
            byte[] toEncryptArray = Encoding.UTF8.GetBytes(toEncrypt);

            MD5CryptoServiceProvider hashMd5 = new MD5CryptoServiceProvider();
            byte[] keyBytes = Encoding.UTF8.GetBytes(key);
            keyArray = hashMd5.ComputeHash(keyBytes);
            hashMd5.Clear();

            TripleDESCryptoServiceProvider tDes = new TripleDESCryptoServiceProvider();
            tDes.Key = keyArray;
            tDes.Mode = CipherMode.ECB;
            tDes.Padding = PaddingMode.PKCS7;

            var cTransform = tDes.CreateEncryptor();
            byte[] resultArray = cTransform.TransformFinalBlock(toEncryptArray, 0, toEncryptArray.Length);
            tDes.Clear();
            return resultArray;
        }

        /// <summary>
        /// Decrypts the toDecrypt string using the key
        /// </summary>
        /// <param name="toDecrypt">The encrypted value</param>
        /// <param name="key">The encryption key</param>
        /// <param name="useHashing">Indicates if using the MD5 method</param>
        /// <returns>The decrypted string</returns>
        public static string Decrypt(string toDecrypt, string key, bool useHashing)
        {
            byte[] keyArray;
            byte[] toDecryptArray = Convert.FromBase64String(toDecrypt);

            if (useHashing)
            {
                MD5CryptoServiceProvider hashMd5 = new MD5CryptoServiceProvider();
                byte[] keyBytes = Encoding.UTF8.GetBytes(key);
                keyArray = hashMd5.ComputeHash(keyBytes);
                hashMd5.Clear();
            }
            else
            {
                keyArray = Encoding.UTF8.GetBytes(key);
            }

            var tDes = new TripleDESCryptoServiceProvider { Key = keyArray, Mode = CipherMode.ECB, Padding = PaddingMode.PKCS7 };
            var cTransform = tDes.CreateDecryptor();
            var resultArray = cTransform.TransformFinalBlock(toDecryptArray, 0, toDecryptArray.Length);
            tDes.Clear();

            return Encoding.UTF8.GetString(resultArray);
        }

        public static string Decrypt(byte[] toDecrypt, string key)
        {
            byte[] keyArray;

            MD5CryptoServiceProvider hashMd5 = new MD5CryptoServiceProvider();
            byte[] keyBytes = Encoding.UTF8.GetBytes(key);
            keyArray = hashMd5.ComputeHash(keyBytes);
            hashMd5.Clear();

            TripleDESCryptoServiceProvider tDes = new TripleDESCryptoServiceProvider { Key = keyArray, Mode = CipherMode.ECB, Padding = PaddingMode.PKCS7 };
            var cTransform = tDes.CreateDecryptor();
            var resultArray = cTransform.TransformFinalBlock(toDecrypt, 0, toDecrypt.Length);
            tDes.Clear();

            return Encoding.UTF8.GetString(resultArray);
        }

        /// <summary>
        /// Encodes a user ID and returns the cipher text.
        /// This is not a fool-proof way of encrypting a userID but
        /// should help to protect the user ID and those managing the system.
        /// </summary>
        /// <param name="userID">String containing the user id to encrypt</param>
        /// <param name="key">The key to use to encrypt the string</param>
        /// <param name="iv">The initialization vector to add to the encrypted string</param>
        /// <returns>The encrypted string</returns>
        public static byte[] EncryptUserID(String userID, String key, String iv)
        {
            if (key.Length < 32) key = key.PadLeft(32, '0');
            if (iv.Length < 16) iv = iv.PadLeft(16, '0');

            byte[] aKey = Encoding.UTF8.GetBytes(key);
            byte[] aIV = Encoding.UTF8.GetBytes(iv);
            byte[] toEncrypt = Encoding.UTF8.GetBytes(userID);
            RijndaelManaged rDel = new RijndaelManaged() { BlockSize = 128 };
            ICryptoTransform transform = rDel.CreateEncryptor(aKey, aIV);

            return Transform(toEncrypt, transform);
        }

        /// <summary>
        /// Decodes a user ID and returns the plain text.
        /// This is not a fool-proof way of decrypting a userID but
        /// should help to protect the user ID and those managing the system.
        /// </summary>
        /// <param name="userID">String containing the user id to decrypt</param>
        /// <param name="key">The key to use to decrypt the string</param>
        /// <param name="iv">The initialization vector to add to the encrypted string</param>
        /// <returns>The plain text string</returns>
        public static String DecryptUserID(byte[] userID, String key, String iv)
        {
            if (key.Length < 32) key = key.PadLeft(32, '0');
            if (iv.Length < 16) iv = iv.PadLeft(16, '0');

            byte[] aKey = Encoding.UTF8.GetBytes(key);
            byte[] aIV = Encoding.UTF8.GetBytes(iv);
            RijndaelManaged rDel = new RijndaelManaged() { BlockSize = 128 };
            ICryptoTransform transform = rDel.CreateDecryptor(aKey, aIV);
            byte[] decryptedData = Transform(userID, transform);
            return Encoding.UTF8.GetString(decryptedData);
        }

        /// <summary>
        /// Performs the encryption from a cryptographic transform object
        /// </summary>
        /// <param name="inputData">The encrypted data to decrypt</param>
        /// <param name="crypto">The cryptographic transform object</param>
        /// <returns>The resultant transformation</returns>
        private static byte[] Transform(byte[] inputData, ICryptoTransform crypto)
        {
            using (MemoryStream memStream = new MemoryStream())
            {
                CryptoStream cryptoStream = new CryptoStream(memStream, crypto, CryptoStreamMode.Write);
                cryptoStream.Write(inputData, 0, inputData.Length);
                cryptoStream.FlushFinalBlock();
                memStream.Position = 0;
                byte[] result = memStream.ToArray();
                memStream.Close();
                return result;
            }
        }

        /// <summary>
        /// Creates a hash code representation of a passPhrase
        /// </summary>
        /// <param name="passPhrase">PassPhrase for the hash</param>
        /// <returns>Hash Code</returns>
        public static byte[] GetPasswordHash(String passPhrase)
        {
            SHA1CryptoServiceProvider sha = new SHA1CryptoServiceProvider();
            ASCIIEncoding ae = new ASCIIEncoding();

            return sha.ComputeHash(ae.GetBytes(passPhrase));
        }
    }
}
