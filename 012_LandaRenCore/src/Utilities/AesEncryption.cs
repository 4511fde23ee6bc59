using System;
using System.IO;
using System.Linq;
using System.Security.Cryptography;
using System.Text;

namespace LandaRen.Core.Utilities
{
    /// <summary>
    /// Encrypts and decrypts values on the fly using AES.
    /// </summary>
    public class AesEncryption
    {
        private const string AES256_KEY = "REPLACE_WITH_32_CHAR_SECRET_KEY!";
        private const string AES256_IV = "REPLACE_16CHARIV";

        /// <summary>
        /// Encrypt the plain text using encryption type AES with a 256 bit key
        /// </summary>
        /// <param name="plainText">The text to be encrypted</param>
        /// <returns>The encrypted value of the plain text</returns>
        public static string Encrypt256(string plainText)
        {
            RijndaelManaged aes = new RijndaelManaged()
            {
                KeySize = 256,
                BlockSize = 128,
                Mode = CipherMode.CBC,
                Padding = PaddingMode.PKCS7
            };

            //Convert strings into byte arrays.

            byte[] iv = System.Text.Encoding.UTF8.GetBytes(AES256_IV);
            byte[] key = System.Text.Encoding.UTF8.GetBytes(AES256_KEY);

            aes.IV = iv;
            aes.Key = key;

            var plainTextBytes = Encoding.UTF8.GetBytes(plainText);

            return Convert.ToBase64String(aes.CreateEncryptor().TransformFinalBlock(plainTextBytes, 0, plainTextBytes.Length));
        }

        /// <summary>
        /// Decrypt the encrypted text using encryption type AES with a 256 bit key
        /// </summary>
        /// <param name="encryptedText">The text to decrypt</param>
        /// <returns>The plain text of the encrypted value</returns>
        public static string Decrypt256(string encryptedText)
        {
            RijndaelManaged aes = new RijndaelManaged()
            {
                KeySize = 256,
                BlockSize = 128,
                Mode = CipherMode.CBC,
                Padding = PaddingMode.PKCS7
            };

            //Convert strings into byte arrays.

            byte[] iv = System.Text.Encoding.UTF8.GetBytes(AES256_IV);
            byte[] key = System.Text.Encoding.UTF8.GetBytes(AES256_KEY);

            aes.IV = iv;
            aes.Key = key;

            var encryptedTextBytes = Convert.FromBase64String(encryptedText);

             var decryptedTextBytes = aes.CreateDecryptor().TransformFinalBlock(encryptedTextBytes, 0, encryptedTextBytes.Length);

             return Encoding.UTF8.GetString(decryptedTextBytes);
        }

        /// <summary>
        /// Encrypt the plain text using encryption type AES with the given key size
        /// </summary>
        /// <param name="plainText">The text to be encrypted</param>
        /// <param name="password">The password to use to perform the encryption</param>
        /// <param name="salt">The salt needed to perform the encryption</param>
        /// <param name="hashAlgorithm">The hash algorithm used to derive the key from the password</param>
        /// <param name="passwordIterations">Number of iterations to perform when setting up the password bytes</param>
        /// <param name="initialVector">The initial vector to use when rendering the cipher</param>
        /// <param name="keySize"> Key size is either 256, 192 or 128 and that is the key size the method uses. Key size needs to be divisible by 8, hence assumes that a byte is 8 bits. eg. 128/8 = 16, 192/8 = 24 or 256/8 = 32. These numbers specify how many characters we have.</param>
        /// <returns>The encrypted value of the plain text</returns>
        public static string Encrypt(string plainText, string password, string salt, string hashAlgorithm, int passwordIterations, string initialVector, int keySize)
        {
            //Convert strings into byte arrays.
            //Let us assume that strings only contain ASCII codes.
            //If strings include Unicode characters, use Unicode, UTF7, or UTF8
            //encoding.
            byte[] initialVectorBytes = System.Text.Encoding.ASCII.GetBytes(initialVector);
            byte[] saltValueBytes = System.Text.Encoding.ASCII.GetBytes(salt);

            //Convert our plaintext into a byte array
            byte[] plainTextBytes = System.Text.Encoding.UTF8.GetBytes(plainText);

            //First, we must create a password, from which the key will be derived. This password will be generated from the specified passphrase and salt value. it opens a generator based on the password, salt, hash name and iterations.
            PasswordDeriveBytes derivedPassword = new PasswordDeriveBytes(password, saltValueBytes, hashAlgorithm, passwordIterations);

            //Use the derived password to create a key. getbytes is a method that Returns pseudo-random key bytes. get/8 because length is the number of bytes and we need bits. its saying i know it is a keysize length but give me a key size divided by 8.
            //This function Returns pseudo-random key bytes. Length is the number of bytes to generate.Calling this method a second time on the same instance returns another sequence of pseudo-random bytes. 
            byte[] keyBytes = derivedPassword.GetBytes(keySize / 8);

            //Create uninitialized instance of the Rijndael object. Returns an instance of the symmetric algorithm that you can use to encrypt and decrypt data
            RijndaelManaged symmetricKey = new RijndaelManaged();

            //Specify mode of operation.
            symmetricKey.Mode = CipherMode.CBC;

            //Create encryptor
            byte[] cipherTextBytes;
            using (ICryptoTransform encryptor = symmetricKey.CreateEncryptor(keyBytes, initialVectorBytes))
            {
                using (MemoryStream memoryStream = new MemoryStream())
                {
                    using (CryptoStream cryptoStream = new CryptoStream(memoryStream, encryptor, CryptoStreamMode.Write))
                    {
                        cryptoStream.Write(plainTextBytes, 0, plainTextBytes.Length);
                        cryptoStream.FlushFinalBlock();
                        // Convert our encrypted data from a memory stream into a byte array.
                        cipherTextBytes = memoryStream.ToArray();

                        memoryStream.Close();
                        cryptoStream.Close();
                    }
                }
            }
            // Convert encrypted data into a base64-encoded string.
            string cipherText = Convert.ToBase64String(cipherTextBytes);

            // Return encrypted string.
            return cipherText;

        }

        /// <summary>
        /// Decrypt the cipher text using encryption type AES with the given key size
        /// </summary>
        /// <param name="cipherText">The encrypted text</param>
        /// <param name="password">The password to use to perform the encryption</param>
        /// <param name="salt">The salt needed to perform the encryption</param>
        /// <param name="hashAlgorithm">The hash algorithm used to derive the key from the password</param>
        /// <param name="passwordIterations">Number of iterations to perform when setting up the password bytes</param>
        /// <param name="initialVector">The initial vector to use when rendering the cipher</param>
        /// <param name="keySize"> Key size is either 256, 192 or 128 and that is the key size the method uses. Key size needs to be divisible by 8, hence assumes that a byte is 8 bits. eg. 128/8 = 16, 192/8 = 24 or 256/8 = 32. These numbers specify how many characters we have.</param>
        /// <returns>The plain text</returns>
        public static string Decrypt(string cipherText, string password, string salt, string hashAlgorithm, int passwordIterations, string initialVector, int keySize)
        {
            // Convert strings defining encryption key characteristics into byte
            // arrays. Let us assume that strings only contain ASCII codes.
            // If strings include Unicode characters, use Unicode, UTF7, or UTF8
            // encoding.
            byte[] initialVectorBytes = Encoding.ASCII.GetBytes(initialVector);
            byte[] saltValueBytes = Encoding.ASCII.GetBytes(salt);

            // Convert our ciphertext into a byte array.
            byte[] cipherTextBytes = Convert.FromBase64String(cipherText);

            // First, we must create a password, from which the key will be 
            // derived. This password will be generated from the specified 
            // passphrase and salt value. The password will be created using
            // the specified hash algorithm. Password creation can be done in
            // several iterations.
            PasswordDeriveBytes derivedPassword = new PasswordDeriveBytes(password, saltValueBytes, hashAlgorithm, passwordIterations);

            // Use the password to generate pseudo-random bytes for the encryption
            // key. Specify the size of the key in bytes (instead of bits).
            byte[] keyBytes = derivedPassword.GetBytes(keySize / 8);

            // Create uninitialized Rijndael encryption object.
            RijndaelManaged symmetricKey = new RijndaelManaged();

            // It is reasonable to set encryption mode to Cipher Block Chaining
            // (CBC). Use default options for other symmetric key parameters.
            symmetricKey.Mode = CipherMode.CBC;

            // Generate decryptor from the existing key bytes and initialization 
            // vector. Key size will be defined based on the number of the key 
            // bytes.
            byte[] plainTextBytes = new byte[cipherTextBytes.Length];
            int byteCount;
            using (ICryptoTransform decryptor = symmetricKey.CreateDecryptor(keyBytes, initialVectorBytes))
            {
                using (MemoryStream memoryStream = new MemoryStream(cipherTextBytes))
                {
                    using (CryptoStream cryptoStream = new CryptoStream(memoryStream, decryptor, CryptoStreamMode.Read))
                    {
                        // Decrypt our ciphertext. The result may be shorter than the buffer.
                        byteCount = 0;
                        int bytesRead;
                        while ((bytesRead = cryptoStream.Read(plainTextBytes, byteCount, plainTextBytes.Length - byteCount)) > 0)
                        {
                            byteCount += bytesRead;
                        }

                        memoryStream.Close();
                        cryptoStream.Close();
                    }
                }
            }

            // Convert decrypted data into a string. 
            // Let us assume that the original plaintext string was UTF8-encoded.
            string plainText = Encoding.UTF8.GetString(plainTextBytes, 0, byteCount);

            // Return decrypted string.   
            return plainText;
        }
    }
}
