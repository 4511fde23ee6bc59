/*
 * Does symmetric encryption with a Rijndael key and IV that GetKey derives from a fixed passphrase
 * and a fixed salt, so every call uses the same pair and any output can be decrypted by any other
 * call. Strings are turned into UTF-16 bytes and Base64, while byte arrays and files pass through
 * a CryptoStream; DecryptBytes instead decodes its plaintext as UTF-8. Each path first applies an
 * optional padding mode from the app config, and that mode must be the same when encrypting and
 * when decrypting. The file also wraps BinaryFormatter serialization of objects to and from byte
 * arrays.
 */
using System;
using System.Linq;
using System.Text;
using System.IO;
using System.Runtime.Serialization.Formatters.Binary;
using System.Security.Cryptography;
using System.Configuration;

namespace LandaRen.TraceVoice.Lib.Utilities
{
  public class Encryption
  {
    static string passphrase = "ENCRYPTION-PASSPHRASE-PLACEHOLDER";
    public static string EncryptString(string clearText)
    {
      // Null or empty input returns "" without encrypting, which matches DecryptString returning
      // "" for empty input.
      if (string.IsNullOrEmpty(clearText))
        return string.Empty;

      return Convert.ToBase64String(EncryptBytes(Encoding.Unicode.GetBytes(clearText)));
    }

    public static byte[] EncryptBytes(byte[] clearData)
    {
      byte[] encryptedData;

      using (MemoryStream ms = new MemoryStream())
      {
        Rijndael alg = GetKey();
        SetPaddingModeIfNeeded(alg);

        using (CryptoStream cs = new CryptoStream(ms, alg.CreateEncryptor(), CryptoStreamMode.Write))
        {
          cs.Write(clearData, 0, clearData.Length);
          // FlushFinalBlock writes the padded last block, and ms.ToArray runs only after the
          // CryptoStream closes so the output includes it; with the default PKCS7 padding, 5
          // plaintext bytes become one 16-byte block.
          cs.FlushFinalBlock();
          cs.Close();
        }

        encryptedData = ms.ToArray();
        ms.Close();
      }

      return encryptedData;
    }

    private static void SetPaddingModeIfNeeded(Rijndael alg)
    {
      const string keyName = "PaddingMode";
      // Reads "PaddingMode" from appSettings; a missing, blank or unrecognized value leaves the
      // algorithm's default padding, and Enum.TryParse also accepts numeric text such as "1" for
      // None.
      var paddingModeString = ConfigurationManager.AppSettings[keyName]; 

      if (string.IsNullOrWhiteSpace(paddingModeString))
        return;

      PaddingMode paddingMode;
      if (!Enum.TryParse(paddingModeString, out paddingMode))
        return;

      alg.Padding = paddingMode;
    }

    /// <summary>
    /// Encrypt a file to into another file, using a Rajndael algorithm
    /// </summary>
    /// <param name="fileIn"></param>
    /// <param name="fileOut"></param>
    public static void EncryptFile(string fileIn, string fileOut)
    {
      using (FileStream fsIn = new FileStream(fileIn, FileMode.Open, FileAccess.Read))
      {
        using (FileStream fsOut = new FileStream(fileOut, FileMode.Create, FileAccess.Write))
        {
          Rijndael alg = GetKey();
          SetPaddingModeIfNeeded(alg);
          using (CryptoStream cs = new CryptoStream(fsOut, alg.CreateEncryptor(), CryptoStreamMode.Write))
          {
            int byteIn;
            byte[] buffer = new byte[4096];
            do
            {
              // Reads up to 4096 bytes per pass, and the final pass reads 0 bytes, writes nothing
              // and ends the loop; a 10000-byte file takes passes of 4096, 4096, 1808 and 0 bytes.
              byteIn = fsIn.Read(buffer, 0, 4096);
              cs.Write(buffer, 0, byteIn);
            } while (byteIn != 0);

            // Appends the padded final block before the CryptoStream is disposed.
            cs.FlushFinalBlock();
          }

          fsOut.Close();
        }
        fsIn.Close();
      }
    }

    public static string DecryptString(string cipherText)
    {
      if (string.IsNullOrEmpty(cipherText))
        return string.Empty;

      // Expects Base64 from EncryptString and decodes the bytes as UTF-16, mirroring the
      // Encoding.Unicode used there.
      byte[] cipherData = Decrypt(Convert.FromBase64String(cipherText));
      return Encoding.Unicode.GetString(cipherData);
    }

    public static byte[] Decrypt(byte[] cipherData)
    {
      byte[] decryptedData;

      using (MemoryStream ms = new MemoryStream())
      {
        Rijndael alg = GetKey();
        SetPaddingModeIfNeeded(alg);

        using (CryptoStream cs = new CryptoStream(ms, alg.CreateDecryptor(), CryptoStreamMode.Write))
        {
          cs.Write(cipherData, 0, cipherData.Length);
          cs.FlushFinalBlock();
          cs.Close();
          // MemoryStream.ToArray still works after the stream is closed, so taking the result here
          // includes the final block.
          decryptedData = ms.ToArray();
        }

        ms.Close();
      }

      return decryptedData;
    }


    /// <summary>
    /// Translate specific encrypted bytes into a plain text.
    /// </summary>
    /// <param name="encryptedBytes">The encrypted bytes.</param>
    public static string DecryptBytes(byte[] encryptedBytes)
    {
      if (encryptedBytes == null)
        return string.Empty;

      UTF8Encoding encoding = new UTF8Encoding();

      // Only the padding setting of this new instance is used; the decryptor gets its key and IV
      // from GetKey, and each call to GetKey derives the same values.
      RijndaelManaged alg = new RijndaelManaged();
      SetPaddingModeIfNeeded(alg);

      byte[] decryptedBytes = null;
      ICryptoTransform decryptor = alg.CreateDecryptor(GetKey().Key, GetKey().IV);

      using (MemoryStream ms = new MemoryStream(encryptedBytes))
      {
        using (CryptoStream cs = new CryptoStream(ms, decryptor, CryptoStreamMode.Read))
        {
          using (MemoryStream plain = new MemoryStream())
          {
            cs.CopyTo(plain);
            decryptedBytes = plain.ToArray();
          }
          cs.Close();
        }
        ms.Close();
      }

      // Decodes the plaintext as UTF-8, unlike DecryptString's UTF-16, so this only round-trips
      // bytes that were encrypted from UTF-8 text.
      return encoding.GetString(decryptedBytes);
    }

    public static void DecryptFile(string fileIn, string fileOut)
    {
      using (FileStream fsIn = new FileStream(fileIn, FileMode.Open, FileAccess.Read))
      {
        using (FileStream fsOut = new FileStream(fileOut, FileMode.Create, FileAccess.Write))
        {
          Rijndael alg = GetKey();
          SetPaddingModeIfNeeded(alg);
          using (CryptoStream cs = new CryptoStream(fsOut, alg.CreateDecryptor(), CryptoStreamMode.Write))
          {
            int byteIn;
            byte[] buffer = new byte[4096];
            do
            {
              byteIn = fsIn.Read(buffer, 0, 4096);
              cs.Write(buffer, 0, byteIn);
            } while (byteIn != 0);
            cs.FlushFinalBlock();
          }
          fsOut.Close();
        }
        fsIn.Close();
      }
    }

    /// <summary>
    /// Decrypt the given file to a string.
    /// </summary>
    /// <param name="sourceFilePath">The full path to the file to read and decrypt.</param>
    /// <returns>The decrypted string.</returns>
    public static string DecryptFileToString(string sourceFilePath)
    {
      var returnString = string.Empty;

      // GetFileText returns "" for a missing file, and DecryptString turns that into "", so a
      // missing file gives "" rather than an exception.
      var text = FileHelper.GetFileText(sourceFilePath);
      if (text != null)
      {
        returnString = DecryptString(text);
      }

      return returnString;
    }


    public static object DeserializeObject(byte[] byteArray)
    {
      object returnVal = null;
      using (MemoryStream ms = new MemoryStream(byteArray))
      {
        BinaryFormatter formatter = new BinaryFormatter();
        // Simple style records assembly names without versions, so the assembly used when reading
        // the data back need not match the one used to write it exactly.
        formatter.AssemblyFormat = System.Runtime.Serialization.Formatters.FormatterAssemblyStyle.Simple;
        ms.Seek(0, SeekOrigin.Begin);
        returnVal = formatter.Deserialize(ms);
        ms.Close();
      }
      return returnVal;
    }
    public static byte[] SerializeObject(object o)
    {
      byte[] data;

      using (MemoryStream ms = new MemoryStream())
      {
        BinaryFormatter formatter = new BinaryFormatter();
        formatter.AssemblyFormat = System.Runtime.Serialization.Formatters.FormatterAssemblyStyle.Simple;

        formatter.Serialize(ms, o);
        data = ms.ToArray();
        ms.Close();
      }

      return data;
    }

    public static Rijndael GetKey()
    {
      // Successive GetBytes calls return further derived bytes, so Key takes the first 32 (a
      // 256-bit key) and IV the next 16; swapping the two calls would change both values.
      PasswordDeriveBytes pdb = new PasswordDeriveBytes(passphrase,
        new byte[] { 0x00, 0x01, 0x02, 0x03, 0x04, 0x05, 0x06, 0x07, 0x08, 0x09, 0x0a, 0x0b, 0x0c });

      Rijndael alg = Rijndael.Create();
      alg.Key = pdb.GetBytes(32);
      alg.IV = pdb.GetBytes(16);
      return alg;
    }
  }
}
