/*
 * Wraps file-system and serialization calls in static helpers that take paths and bytes, hold no
 * state of their own, and can be called in any order. The Try methods turn every exception into
 * false. The read helpers report a missing file as null or an empty string instead of throwing.
 * Random file names join GUID text with a random number and keep only the requested number of
 * trailing characters. The binary serializer pair are meant to be used together, since both use
 * the same simple assembly-name setting.
 */
using System;
using System.IO;
using System.Runtime.Serialization.Formatters.Binary;

namespace LandaRen.Core.Utilities
{
    public class FileUtility
    {

        /// <summary>
        /// Method TryMove
        /// </summary>
        /// <returns>Boolean value indicating the success of the file move</returns>  
        public static bool TryMove(String sourcePath, String destinationPath)
        {
            // The catch takes every exception, such as a missing source or an existing
            // destination, and reports it only as false, so the cause is lost.
            try
            {
                File.Move(sourcePath, destinationPath);

                return true;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Method TryCopy
        /// </summary>
        /// <returns>Boolean value indicating the success of the file copy</returns>  
        public static bool TryCopy(String sourcePath, String destinationPath)
        {
            try
            {
                // This overload never overwrites, so an existing destination makes File.Copy throw
                // and the method returns false.
                File.Copy(sourcePath, destinationPath);

                return true;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Method TryCopy
        /// </summary>
        /// <returns>Boolean value indicating the success of the file copy</returns>  
        public static bool TryCopy(String sourcePath, String destinationPath, bool overWrite)
        {
            try
            {
                // With overWrite true an existing destination is replaced; with false this behaves
                // like the two-argument overload.
                File.Copy(sourcePath, destinationPath, overWrite);

                return true;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Method GetFileNameFromPath
        /// </summary>
        /// <returns>A string containing the filename</returns>  
        public static String GetFileNameFromPath(String filePath)
        {
            // Keeps the extension by default, so "C:\\in\\a.pdf" gives "a.pdf" when that file
            // exists.
            return GetFileNameFromPath(filePath, true);
        }

        /// <summary>
        /// Method GetFileNameFromPath
        /// </summary>
        /// <param name="withExtension">Boolean value indicating whether to return the file extension or not</param>
        /// <returns>A string containing the filename</returns>  
        public static String GetFileNameFromPath(String filePath, Boolean withExtension)
        {
            // Returns null for a null or empty path, and also when no file exists there, because
            // FileInfo.Exists is false for both a missing path and a directory.
            if (!String.IsNullOrEmpty(filePath))
            {
                FileInfo info = new FileInfo(filePath);

                if (info.Exists)
                {
                    if (!withExtension)
                    {
                        // Only the last extension is removed, so "report.final.pdf" gives
                        // "report.final".
                        return Path.GetFileNameWithoutExtension(info.Name);
                    }
                    else
                    {
                        return info.Name;
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// Method GetFileText
        /// </summary>
        /// <returns>A string containing the text of the file</returns>  
        public static String GetFileText(String filePath)
        {
            // A missing file gives an empty string, while GetFileBytes gives null for the same
            // case, so callers must check each one differently.
            if (File.Exists(filePath))
            {
                return File.ReadAllText(filePath);
            }
            else
                return string.Empty;
        }

        /// <summary>
        /// Method GetFileBytes
        /// </summary>
        /// <returns>A byte array containing the file data</returns>  
        public static Byte[] GetFileBytes(String filePath)
        {
            if (!File.Exists(filePath))
                return null;

            // FileShare.ReadWrite lets the file be read while another process still has it open
            // for writing.
            using (Stream stream = new FileStream(filePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            {
                // The length is read once, so the array is sized to the file as it was when it was
                // opened.
                Int32 length = (Int32)stream.Length;
                Byte[] fileBytes = new Byte[length];

                stream.Seek(0, SeekOrigin.Begin);
                stream.Read(fileBytes, 0, length);

                stream.Close();

                return fileBytes;
            }
        }

        /// <summary>
        /// Method GenerateMimeType
        /// </summary>
        /// <returns>A string containing the mime type</returns>  
        public static String GenerateMimeType(String extension)
        {
            String result = String.Empty;

            if (extension == null)
                return result;

            // The match ignores case but expects the extension without a dot, so "PDF" gives
            // "Application/pdf" while ".pdf" falls through to the default.
            switch (extension.ToLowerInvariant())
            {
                case "htm":
                    result = "text/HTML";
                    break;
                case "html":
                    result = "text/HTML";
                    break;
                case "txt":
                    result = "text/plain";
                    break;
                case "csv":
                    result = "text/plain";
                    break;
                case "gif":
                    result = "image/gif";
                    break;
                case "tif":
                    result = "image/tif";
                    break;
                case "jpg":
                    result = "image/jpeg";
                    break;
                case "jpeg":
                    result = "image/jpeg";
                    break;
                case "doc":
                    result = "Application/msword";
                    break;
                case "rtf":
                    result = "Application/msword";
                    break;
                case "pdf":
                    result = "Application/pdf";
                    break;
                // Any extension not listed, including an empty string, maps to
                // "Application/unknown"; only null gives an empty string.
                default:
                    result = "Application/unknown";
                    break;
            }

            return result;
        }

        /// <summary>
        /// Method GenerateRandomFilename
        /// </summary>
        /// <returns>A string containing the random file name</returns>  
        public static String GenerateRandomFilename(String extension, int length)
        {
            if (extension == null) extension = string.Empty;

            // A dot is added only when the extension has none anywhere, so "pdf" becomes ".pdf"
            // and ".pdf" stays as it is.
            if ((extension != string.Empty) && (extension.IndexOf(".") < 0))
            {
                extension = "." + extension;
            } //end if

            // A 16-byte GUID becomes 24 Base64 characters. Removing the padding leaves 22, or
            // fewer when "/" or "+" also occur, and the text is then upper-cased.
            string baseID = Convert.ToBase64String(Guid.NewGuid().ToByteArray()).Replace("=", "").Replace("/", "").Replace("+", "").ToUpper();
            // Next(0, 9999) gives 0 to 9998, so between one and four digits are added. The seed is
            // the current millisecond.
            string randomVal = (new System.Random(System.DateTime.Now.Millisecond)).Next(0, 9999).ToString();

            randomVal = baseID + randomVal;
            // Takes the trailing characters. With length 10 and a random value of "42", the name
            // is the last 8 GUID characters plus "42" plus the extension. The length must not
            // exceed the joined text, or Substring throws.
            randomVal = (randomVal.Substring(randomVal.Length - length, length)) + extension;
            return randomVal;
        }

        /// <summary>
        /// Method GenerateRandomFilename
        /// </summary>
        /// <returns>A string containing the file name</returns>  
        public static String GenerateRandomFilename(String extension)
        {
            return GenerateRandomFilename(extension, 10);
        }

        /// <summary>
        /// Method WriteBinaryToFile
        /// </summary>
        public static void WriteBinaryToFile(byte[] data, String file)
        {
            // FileMode.Create replaces any existing content, and FileShare.None locks the file
            // against other access while it is being written.
            using (FileStream fileStream = new FileStream(file, FileMode.Create, FileAccess.Write, FileShare.None))
            using (BinaryWriter binaryWriter = new BinaryWriter(fileStream))
            {
                if (binaryWriter.BaseStream.CanWrite)
                {
                    binaryWriter.Write(data);
                }
                binaryWriter.Close();
                fileStream.Close();
            }
        }

        /// <summary>
        /// Method WriteTextToFile
        /// </summary>
        public static void WriteTextToFile(string line, String file)
        {

            // OpenOrCreate keeps the existing content, and the seek to the end makes each call add
            // a line instead of overwriting from the start. If the stream cannot seek, nothing is
            // written and no error is raised.
            using (FileStream fileStream = new FileStream(file, FileMode.OpenOrCreate, FileAccess.Write, FileShare.ReadWrite))
            using (StreamWriter textWriter = new StreamWriter(fileStream))
            {
                if (textWriter.BaseStream.CanWrite && textWriter.BaseStream.CanSeek)
                {
                    textWriter.BaseStream.Seek(0, SeekOrigin.End);
                    textWriter.WriteLine(line);
                }
                textWriter.Close();
                fileStream.Close();
            }
        }

        /// <summary>
        /// Method AppendTextToFile
        /// </summary>
        public static void AppendTextToFile(string line, String file)
        {
            // FileMode.Append already places the stream at the end, and FileShare.None blocks
            // other writers for the length of the call.
            using (FileStream fileStream = new FileStream(file, FileMode.Append, FileAccess.Write, FileShare.None))
            using (StreamWriter textWriter = new StreamWriter(fileStream))
            {
                if (textWriter.BaseStream.CanWrite && textWriter.BaseStream.CanSeek)
                {
                    textWriter.BaseStream.Seek(0, SeekOrigin.End); //This is here not sure why
                    textWriter.WriteLine(line);
                }
                textWriter.Close();
                fileStream.Close();
            }
        }

        /// <summary>
        /// Method DeserializeObject
        /// </summary>
        /// <returns>The object that was created from the byte[]</returns>  
        public static Object DeserializeObject(Byte[] byteArray)
        {
            Object result = null;
            using (MemoryStream memStream = new MemoryStream(byteArray))
            {
                BinaryFormatter binaryFormatter = new BinaryFormatter();
                // Simple style records and resolves only the assembly's simple name, so bytes
                // written by SerializeObject with this setting can still be read after the
                // assembly version changes.
                binaryFormatter.AssemblyFormat = System.Runtime.Serialization.Formatters.FormatterAssemblyStyle.Simple;
                memStream.Seek(0, SeekOrigin.Begin);
                result = binaryFormatter.Deserialize(memStream);
                memStream.Close();
            }
            return result;
        }

        /// <summary>
        /// Method SerializeObject
        /// </summary>
        /// <returns>The byte[] that was created from the object</returns>  
        public static Byte[] SerializeObject(Object o)
        {
            Byte[] result;
            using (MemoryStream memStream = new MemoryStream())
            {
                BinaryFormatter binaryFormatter = new BinaryFormatter();
                binaryFormatter.AssemblyFormat = System.Runtime.Serialization.Formatters.FormatterAssemblyStyle.Simple;
                // The object graph must be marked serializable, or Serialize throws and no bytes
                // are returned.
                binaryFormatter.Serialize(memStream, o);
                result = memStream.ToArray();
                memStream.Close();
            }
            return result;
        }

        public static void DeleteIfExists(string filename)
        {
            // A missing file is silently skipped; other delete failures still throw to the caller.
            if (File.Exists(filename))
                File.Delete(filename);
        }
    }

}
