/*
 * Uploads one local file into a "PCCall" folder on an FTP server and records success in the
 * diagnostic log. Port 990 chooses the client's Connect overload that takes no port, with
 * ESSLSupportMode.All and a certificate check; any other port connects in clear text on that port.
 * Any failure is rethrown as an Exception that carries the file, the target path and the original
 * message.
 */
using AlexPilotti.FTPS.Client;
using System;
using System.IO;
using System.Net.Security;
using System.Security.Cryptography.X509Certificates;

namespace LandaRen.TraceVoice.Lib.Utilities
{
  public class FTPHelper
  {
    private const string FTP_DESTINATION_FOLDER = "PCCall";

    public static void FTPFile(string fileToFTP, string ftpIPAddress, 
      string ftpUserName, string ftpPassword, int ftpPort)
    {
      bool ftpSuccess = false;
      string errMessage = string.Empty;

      // For example, "C:\rec\call1.wav" becomes "PCCall/call1.wav", a path relative to the login
      // folder.
      string ftpFilePath = FTP_DESTINATION_FOLDER + "/" + Path.GetFileName(fileToFTP);

      try
      {
        FTPSClient ftpsClient = new FTPSClient();

        if (ftpPort == 990)
        {
          ftpsClient.Connect(ftpIPAddress, new System.Net.NetworkCredential(ftpUserName, ftpPassword),
          ESSLSupportMode.All,
          new RemoteCertificateValidationCallback(ValidateServerCertificate));
        }
        else
        {
          ftpsClient.Connect(ftpIPAddress, ftpPort, new System.Net.NetworkCredential(ftpUserName, ftpPassword),
          ESSLSupportMode.ClearText);
        }
        ftpsClient.PutFile(fileToFTP, ftpFilePath);
        ftpsClient.Close();
        ftpSuccess = true;
      }
      catch (Exception ex)
      {
        errMessage = ex.Message;
        throw new Exception("FTP failed for file " + fileToFTP + " to " + ftpFilePath + "." + ex.Message + " Please contact Trace technical support.");
      }

      if (ftpSuccess == true)
      {
        Logging.AddToDiagnosticLog("Inside FTPFile ftpSuccess is TRUE file sent:" + fileToFTP + " to:" + ftpFilePath);
      }
      else
      {
        Logging.AddToDiagnosticLog("ERROR Inside FTPFile:" + errMessage);
      }
    }

    private static bool ValidateServerCertificate(object sender, X509Certificate certificate,
       X509Chain chain,
       SslPolicyErrors sslPolicyErrors)
    {
      // Accepts the server certificate only when the platform reports no policy errors for its
      // name, chain or availability.
      return sslPolicyErrors == SslPolicyErrors.None;
    }
  }
}
