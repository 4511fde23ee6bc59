using System.Security.Cryptography;
using System.IO;

namespace LandaRen.Core.Encryption
{
	/// <summary>
	/// This class uses a symmetric key algorithm (Rijndael/AES) to encrypt and 
	/// decrypt data. As long as encryption and decryption routines use the same key,
	/// this class is able to encrypt and decrypt data.
	/// </summary>
	public class AesEncryption
	{
		/// <summary>
		/// Generates a random number using RNGCryptoServiceProvider class.
		/// </summary>
		/// <param name="length">The length (in bytes) of the random number desired</param>
		/// <returns></returns>
		public byte[] GenerateRandomNumber(int length)
		{
			// The length is taken as given; zero yields an empty array and a negative value throws
			// before any random bytes are drawn.
			var randomNumber = new byte[length];
			using (var rng = new RNGCryptoServiceProvider())
			{
				rng.GetBytes(randomNumber);
			}

			return randomNumber;
		}

		/// <summary>
		/// Encrypts <paramref name="dataToEncrypt"/> using the specified <paramref name="key"/>
		/// </summary>
		/// <param name="dataToEncrypt">The data to encrypt</param>
		/// <param name="key">The key to use to encrypt data</param>
		/// <param name="iv">Initialization vector</param>
		/// <returns></returns>
		public byte[] Encrypt(byte[] dataToEncrypt, byte[] key, byte[] iv)
		{
			using (var aes = new AesCryptoServiceProvider())
			{
				// CBC with PKCS7 must match Decrypt exactly, or decryption fails on padding or
				// returns garbled bytes.
				aes.Mode = CipherMode.CBC;
				aes.Padding = PaddingMode.PKCS7;
				// The key must be 16, 24 or 32 bytes and the IV 16 bytes, the AES block size;
				// other lengths throw here.
				aes.Key = key;
				aes.IV = iv;
				using (var encryptedStream = new MemoryStream())
				{
					var encryptStream = new CryptoStream(encryptedStream, aes.CreateEncryptor(),
															CryptoStreamMode.Write);
					encryptStream.Write(dataToEncrypt, 0, dataToEncrypt.Length);
					// Writes the final padded block; without it the last block is lost. PKCS7
					// always adds padding, so 46 bytes of input give 48 bytes of output.
					encryptStream.FlushFinalBlock();
					return encryptedStream.ToArray();
				}
			}
		}

		/// <summary>
		/// Decrypts <paramref name="dataToDecrypt"/> using the specified <paramref name="key"/>
		/// </summary>
		/// <param name="dataToDecrypt">The data to decrypt</param>
		/// <param name="key">The key to use to decrypt data</param>
		/// <param name="iv">Initialization vector</param>
		/// <returns></returns>
		public byte[] Decrypt(byte[] dataToDecrypt, byte[] key, byte[] iv)
		{
			using (var aes = new AesCryptoServiceProvider())
			{
				aes.Mode = CipherMode.CBC;
				aes.Padding = PaddingMode.PKCS7;
				aes.Key = key;
				aes.IV = iv;
				using (var encryptedStream = new MemoryStream())
				{
					var encryptStream = new CryptoStream(encryptedStream, aes.CreateDecryptor(),
															CryptoStreamMode.Write);
					encryptStream.Write(dataToDecrypt, 0, dataToDecrypt.Length);
					// Checks and strips the PKCS7 padding, so a wrong key, IV or corrupted input
					// usually throws CryptographicException here.
					encryptStream.FlushFinalBlock();
					return encryptedStream.ToArray();
				}
			}
		}

	}

}
