// Stand-in for AlexPilotti.FTPS.Client.FTPSClient (FTP/FTPS client library, not served by any registry).
// Hands each transfer on to FluentFTP (NuGet). ClearText is plain FTP, on the port given or else 21; All is FTP
// over TLS from the first byte (implicit) on port 990.
using System;
using System.Net;
using System.Net.Security;
using FluentFTP;

namespace AlexPilotti.FTPS.Client
{
    public enum ESSLSupportMode
    {
        ClearText,
        All
    }

    public class FTPSClient
    {
        private FtpClient client;

        public void Connect(string hostname, NetworkCredential credential, ESSLSupportMode sslSupportMode)
        {
            Connect(hostname, credential, sslSupportMode, null);
        }

        public void Connect(string hostname, int port, NetworkCredential credential, ESSLSupportMode sslSupportMode)
        {
            Connect(hostname, port, credential, sslSupportMode, null);
        }

        public void Connect(string hostname, NetworkCredential credential, ESSLSupportMode sslSupportMode,
            RemoteCertificateValidationCallback userValidateServerCertificate)
        {
            Connect(hostname, sslSupportMode == ESSLSupportMode.All ? 990 : 21, credential, sslSupportMode,
                userValidateServerCertificate);
        }

        private void Connect(string hostname, int port, NetworkCredential credential, ESSLSupportMode sslSupportMode,
            RemoteCertificateValidationCallback userValidateServerCertificate)
        {
            bool implicitSsl = sslSupportMode == ESSLSupportMode.All;
            client = new FtpClient(hostname, credential.UserName, credential.Password, port);
            client.Config.EncryptionMode = implicitSsl ? FtpEncryptionMode.Implicit : FtpEncryptionMode.None;
            if (userValidateServerCertificate != null)
            {
                client.ValidateCertificate += (control, e) =>
                    e.Accept = userValidateServerCertificate(control, e.Certificate, e.Chain, e.PolicyErrors);
            }
            client.Connect();
        }

        public void PutFile(string localFileName, string remoteFileName)
        {
            FtpStatus status = client.UploadFile(localFileName, remoteFileName, FtpRemoteExists.Overwrite);
            if (status != FtpStatus.Success)
            {
                throw new InvalidOperationException("Upload of " + localFileName + " to " + remoteFileName + " failed.");
            }
        }

        public void Close()
        {
            if (client != null)
            {
                client.Disconnect();
                client.Dispose();
                client = null;
            }
        }
    }
}
