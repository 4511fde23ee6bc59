/*
 * Provides static file helpers: getting a file's name, reading a whole file as text or bytes,
 * mapping an extension to a MIME type, three kinds of writes (replace, write at the end with
 * shared access, append with exclusive access), and a folder permission probe. A missing file
 * gives different results per helper: GetFileNameFromPath and GetFileBytes return null, while
 * GetFileText returns "".
 */
using System;
using System.IO;

namespace LandaRen.TraceVoice.Lib.Utilities
{
  public class FileHelper
  {
    public static string GetFileNameFromPath(string filePath)
    {
      return GetFileNameFromPath(filePath, true);
    }

    /// <summary>
    /// Returns null for a null or empty path and for a file that does not exist, so it also serves
    /// as an existence check.
    /// </summary>
    public static string GetFileNameFromPath(string filePath, bool withExtension)
    {
      if (!string.IsNullOrEmpty(filePath))
      {
        FileInfo finfo = new FileInfo(filePath);

        if (finfo.Exists)
        {
          // For example, "report.final.pdf" with withExtension false gives "report.final", because
          // only the last extension is removed.
          return withExtension ? finfo.Name : Path.GetFileNameWithoutExtension(finfo.Name);
        }
      }

      return null;
    }

    /// <summary>
    /// Return full text of requested file as a String. 
    /// </summary>
    /// <param name="filePath"></param>
    public static string GetFileText(string filePath)
    {
      if (File.Exists(filePath))
      {
        return File.ReadAllText(filePath);
      }

      return string.Empty;
    }

    public static byte[] GetFileBytes(string filePath)
    {
      if (!File.Exists(filePath))
      {
        return null;
      }

      // FileShare.Read lets other readers open the file during the read but blocks writers.
      using (Stream fs = new FileStream(filePath, FileMode.Open, FileAccess.Read, FileShare.Read))
      {
        var fileLength = (int)fs.Length;

        byte[] buffer = new byte[fileLength];

        fs.Seek(0, SeekOrigin.Begin);
        fs.Read(buffer, 0, fileLength);
        fs.Close();
        return buffer;
      }
    }

    public static string GenerateMimeType(string extension)
    {
      var mimeType = string.Empty;
      // A null extension gives ""; matching ignores case and expects no leading dot, so ".pdf"
      // falls through to "Application/unknown".
      if (extension != null)
      {
        switch (extension.ToLowerInvariant())
        {
          case "htm":
          case "html":
            mimeType = "text/HTML";
            break;
          case "txt":
          case "csv":
            mimeType = "text/plain";
            break;
          case "gif":
            mimeType = "image/gif";
            break;
          case "tif":
            mimeType = "image/tif";
            break;
          case "jpg":
          case "jpeg":
            mimeType = "image/jpeg";
            break;
          case "doc":
          case "rtf":
            mimeType = "Application/msword";
            break;
          case "pdf":
            mimeType = "Application/pdf";
            break;
          default:
            mimeType = "Application/unknown";
            break;
        }
      }

      return mimeType;
    }

    public static void WriteBinaryToFile(
        byte[] data,
        string file)
    {
      // FileMode.Create truncates an existing file, and FileShare.None blocks all other access
      // while writing.
      using (FileStream outStream = new FileStream(
        file,
        FileMode.Create,
        FileAccess.Write,
        FileShare.None))
      {
        using (BinaryWriter writer = new BinaryWriter(outStream))
        {
          if (writer.BaseStream.CanWrite)
          {
            writer.Write(data);
          }

          writer.Flush();
          writer.Close();
        }

        outStream.Close();
      }
    }

    public static void WriteTextToFile(
        string line,
        string file)
    {
      // OpenOrCreate does not truncate, and the seek to the end below makes this an append too; it
      // differs from AppendTextToFile mainly by allowing others to read and write meanwhile.
      using (FileStream outStream = new FileStream(
        file,
        FileMode.OpenOrCreate,
        FileAccess.Write,
        FileShare.ReadWrite))
      {
        using (StreamWriter writer = new StreamWriter(outStream))
        {
          if (writer.BaseStream.CanWrite && writer.BaseStream.CanSeek)
          {
            writer.BaseStream.Seek(0, SeekOrigin.End);
            // Write once and once only!!!!
            writer.WriteLine(line);
          }

          writer.Flush();
          writer.Close();
        }

        outStream.Close();
      }
    }

    public static void AppendTextToFile(
        string line,
        string file)
    {
      // FileMode.Append creates the file if it is missing and opens it positioned at the end, with
      // no sharing.
      using (FileStream outStream = new FileStream(
        file,
        FileMode.Append,
        FileAccess.Write,
        FileShare.None))
      {
        using (StreamWriter writer = new StreamWriter(outStream))
        {
          if (writer.BaseStream.CanWrite && writer.BaseStream.CanSeek)
          {
            writer.BaseStream.Seek(0, SeekOrigin.End);
            // Write once and once only!!!!
            writer.WriteLine(line);
          }

          writer.Flush();
          writer.Close();
        }

        outStream.Close();
      }
    }

    /// <summary>
    /// Check if the user has enough permissions on the folder.
    /// </summary>
    /// <param name="folderPath">The folder to check.</param>
    /// <returns>If the cfurrent user can read a file in the given path.</returns>
    public static bool HasPermissions(string folderPath)
    {
      try
      {
        // Reading the folder's access control list is the probe; only UnauthorizedAccessException
        // maps to false, and any other exception, such as one for a missing folder, propagates to
        // the caller.
        Directory.GetAccessControl(folderPath);
        return true;
      }
      catch (UnauthorizedAccessException)
      {
        return false;
      }
    }
  }
}
