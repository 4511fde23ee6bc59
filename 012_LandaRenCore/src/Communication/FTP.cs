using System.Collections.ObjectModel;
using LandaRen.Core.Communication.DataAccess;
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using LandaRen.Core.Servers;

namespace LandaRen.Core.Communication
{
	public class FTP
	{
		/// <summary>
		/// Set only by the two database-backed constructors; it stays 0 when the address and
		/// credentials are passed in directly.
		/// </summary>
		private readonly int serverIDValue;
		private int ftpPortValue;
		private readonly string connectionStringValue = "";

		private string ftpPasswordValue = "";
		private string ftpUsernameValue = "";
		/// <summary>
		/// Stays empty if the database holds no address for the server, in which case the URIs
		/// built below have an empty host part.
		/// </summary>
		private string ipAddressValue = "";


		/// <summary>
		/// Your Constructor!
		/// </summary>
		/// <param name="serverID">The ID of the server you're connecting to</param>
		/// <param name="connectionString">The database connection string</param>
		public FTP(int serverID, string connectionString)
		{
            this.connectionStringValue = connectionString;
            this.serverIDValue = serverID;
			// Must run after the two fields above are set, because it reads both of them.
			GetFtpConnectionInfo();
		}

        /// <summary>
        /// Your Constructor!
        /// </summary>
        /// <param name="currentServer">The server you're connecting to</param>
        public FTP(Server currentServer)
        {
            // The server's VCTWebDb connection string names the database used for the lookup.
            connectionStringValue = currentServer.VCTWebDb;
            serverIDValue = currentServer.ServerID;
            GetFtpConnectionInfo();
        }

        /// <summary>
        /// Skips the database lookup, so FTPPort stays 0.
        /// </summary>
        public FTP(string serverIPAddress, string userID, string password)
        {
            this.ipAddressValue = serverIPAddress;
            this.ftpUsernameValue = userID;
            this.ftpPasswordValue = password;

        }

		/// <summary>
		/// The IP Address of the Server you're connecting to
		/// </summary>
		public string IPAddress
		{
			get { return ipAddressValue; }
		}

		/// <summary>
		/// The FTP Username for the Server, IPAddress, you're connecting to
		/// </summary>
		public string FTPUsername
		{
			get { return ftpUsernameValue; }
		}

		/// <summary>
		/// The FTP Password for the Server, IPAddress, you're connecting to
		/// </summary>
		public string FTPPassword
		{
			get { return ftpPasswordValue; }
		}

		/// <summary>
		/// The FTP Port to use, which is found in the IP Table
		/// </summary>
		public int FTPPort
		{
			// The URIs built in this class carry no port, so this value is only exposed and not
			// applied to any request.
			get { return ftpPortValue; }
		}

		/// <summary>
		/// Gets the list of files in the Test folder of the FTP root
		/// </summary>
		/// <returns>A List of Strings that are the path related files</returns>
		public List<string> GetFileList()
		{
			var returnValue = new List<string>();

			// The listed folder is fixed as Test under the FTP root.
			var request = (FtpWebRequest) WebRequest.Create(string.Format("ftp://{0}/Test/", ipAddressValue));
			request.Credentials = new NetworkCredential(ftpUsernameValue, ftpPasswordValue);
			request.Method = WebRequestMethods.Ftp.ListDirectory;
            request.KeepAlive = false;

			using (var response = (FtpWebResponse) request.GetResponse())
			{
				var responseStream = response.GetResponseStream();
				using (var reader = new StreamReader(responseStream))
				{
					// Splitting on both CR and LF and dropping empty entries turns a reply such as
					// "a.txt\r\nb.txt\r\n" into exactly two names, with no blanks from the CRLF
					// pairs.
					string[] files = reader.ReadToEnd().Split(new[] {'\r', '\n'}, StringSplitOptions.RemoveEmptyEntries);
					foreach (string s in files)
					{
						returnValue.Add(s);
					}
				}
			}
			return returnValue;
		}

    	public Collection<string> GetFileList(string filePath)
    	{
    		var returnValue = new List<string>();

            var request = (FtpWebRequest)WebRequest.Create(string.Format("ftp://{0}/{1}/", ipAddressValue, filePath));
			request.Credentials = new NetworkCredential(ftpUsernameValue, ftpPasswordValue);
			request.Method = WebRequestMethods.Ftp.ListDirectory;
            request.KeepAlive = false;

			using (var response = (FtpWebResponse) request.GetResponse())
			{
				var responseStream = response.GetResponseStream();
				using (var reader = new StreamReader(responseStream))
				{
					string[] files = reader.ReadToEnd().Split(new[] {'\r', '\n'}, StringSplitOptions.RemoveEmptyEntries);
					foreach (string s in files)
					{
						returnValue.Add(s);
					}
				}
			}
    		return new Collection<string>(returnValue);
    	}

    	/// <summary>
		/// Check if a directory Exists
		/// </summary>
		/// <param name="directoryPath">The path to check</param>
		/// <returns>TRUE if the object exists, else FALSE</returns>
		public bool DirExists(string directoryPath)
		{
			var ftpWebRequest = (FtpWebRequest) WebRequest.Create(directoryPath);
			ftpWebRequest.Credentials = new NetworkCredential(ftpUsernameValue, ftpPasswordValue);
			ftpWebRequest.UseBinary = true;
			ftpWebRequest.UsePassive = true;
			ftpWebRequest.Method = WebRequestMethods.Ftp.ListDirectory;
            ftpWebRequest.KeepAlive = false;
			FtpWebResponse response = null;
			Stream ftpStream = null;
			try
			{
				response = (FtpWebResponse) ftpWebRequest.GetResponse();
				ftpStream = response.GetResponseStream();
				ftpStream.Close();
				return true;
			}
			catch (WebException ex)
			{
				// Any WebException gives false, both when there is no response and for every
				// status code in the switch below. Other exception types are not caught here.
				var ftpResponse = (FtpWebResponse) ex.Response;
				if (ftpResponse == null)
				{
					return false;
				}
                switch (ftpResponse.StatusCode)
                {
                    case FtpStatusCode.ActionNotTakenFileUnavailable:
                        ftpResponse.Close();
                        return false;
                    case FtpStatusCode.CantOpenData:
                    default:
                        ftpResponse.Close();
                        return false;
                }
			}
			finally
			{
				if (response != null)
				{
					response.Close();
				}
				if (ftpStream != null)
				{
					ftpStream.Close();
				}
			}
		}

		public bool FileExists(string filePath)
		{
			// filePath is also a full URI; the file-size request is used to test whether the file
			// exists.
			var ftpWebRequest = (FtpWebRequest)WebRequest.Create(filePath);
			ftpWebRequest.Credentials = new NetworkCredential(ftpUsernameValue, ftpPasswordValue);
			ftpWebRequest.UseBinary = true;
			ftpWebRequest.Method = WebRequestMethods.Ftp.GetFileSize;
            ftpWebRequest.KeepAlive = false;
			try
			{
				using (var ftpresp = (FtpWebResponse)ftpWebRequest.GetResponse())
				{
					long fileSize = ftpresp.ContentLength;
					ftpresp.Close();
					// A file counts as present only when the reported size is above zero. An empty
					// file, or a reply without a length (ContentLength of -1), yields false, and
					// any exception also yields false.
					if (fileSize > 0) return true;
				}
			}
			catch
			{
				return false;
			 }
			return false;
		}

		/// <summary>
		/// Copies the response into outputStream in 2048-byte chunks until Read returns 0. The
		/// output stream is left open and not rewound, so the caller still owns it. Request errors
		/// propagate to the caller.
		/// </summary>
		public void Download(string filePath, Stream outputStream)
		{
			string uri = "ftp://" + ipAddressValue + "/" + filePath;
			var reqFTP = (FtpWebRequest)FtpWebRequest.Create(uri);
			reqFTP.Method = WebRequestMethods.Ftp.DownloadFile;
			reqFTP.UseBinary = true;
			reqFTP.Credentials = new NetworkCredential(ftpUsernameValue, ftpPasswordValue);
            reqFTP.KeepAlive = false;
			using (var response = (FtpWebResponse) reqFTP.GetResponse())
			{
				using (Stream responseStream = response.GetResponseStream())
				{
					var buffer = new byte[2048];
					int readCount = responseStream.Read(buffer, 0, 2048);
					while (readCount > 0)
					{
						outputStream.Write(buffer, 0, readCount);
						readCount = responseStream.Read(buffer, 0, 2048);
					}
				}
			}
		}

		public void Upload(string filePath, string destinationFilePath)
		{
			// The stream opened here is disposed by the overload it is passed to.
			var fileStream = new FileStream(filePath, FileMode.Open, FileAccess.Read);
			Upload(fileStream, destinationFilePath);
		}

		public void Upload(Stream fileStream, string destinationFilePath)
		{
			var sourceStream = fileStream;

			var request = (FtpWebRequest) WebRequest.Create(new Uri(destinationFilePath));
			request.Credentials = new NetworkCredential(ftpUsernameValue, ftpPasswordValue);
            request.KeepAlive = false;

			request.Method = WebRequestMethods.Ftp.UploadFile;
			request.UseBinary = true;
			// ContentLength comes from the stream's Length, so the stream must support Length, or
			// this line throws before anything is sent.
			request.ContentLength = sourceStream.Length;
			var buffer = new byte[2048];

			// The using disposes the caller's stream when the upload ends, on success or failure.
			using (sourceStream)
			{
				Stream requestStream = null;
				try
				{
					requestStream = request.GetRequestStream();
					int readCount = sourceStream.Read(buffer, 0, 2048);
					while (readCount != 0)
					{
						requestStream.Write(buffer, 0, readCount);
						readCount = sourceStream.Read(buffer, 0, 2048);
					}
				}
				catch (WebException webex)
				{
					// The server's status text becomes the message of a plain Exception; unlike
					// the static overload, this one does not keep the WebException as the inner
					// exception.
					var ftpResponse = (FtpWebResponse) webex.Response;
					throw new Exception(ftpResponse.StatusDescription);
				}
				finally
				{
					if (requestStream != null)
					{
						// Closing the request stream completes sending the file.
						requestStream.Close();
					}
				}
			}
		}

		
		/// <summary>
		/// Static variant for callers without an FTP instance: the credentials are passed in, and
		/// destinationFilePath is a full URI.
		/// </summary>
		public static void Upload(string filePath, string destinationFilePath, string userID, string password)
		{
			var fileStream = new FileStream(filePath, FileMode.Open, FileAccess.Read);
			Upload(fileStream, destinationFilePath, userID, password);
		}

		public static void Upload(Stream fileStream, string destinationFilePath, string userID, string password)
		{
			var sourceStream = fileStream;

			var request = (FtpWebRequest) WebRequest.Create(new Uri(destinationFilePath));
			request.Credentials = new NetworkCredential(userID, password);
            request.KeepAlive = false;

			request.Method = WebRequestMethods.Ftp.UploadFile;
			request.UseBinary = true;
			request.ContentLength = sourceStream.Length;
			var buffer = new byte[2048];
			
			using(sourceStream)
			{
				Stream requestStream = null;
				try
				{
					requestStream = request.GetRequestStream();
					int readCount = sourceStream.Read(buffer, 0, 2048);
					while (readCount != 0)
					{
						requestStream.Write(buffer, 0, readCount);
						readCount = sourceStream.Read(buffer, 0, 2048);
					}
				}
				catch (WebException webex)
				{
					var ftpResponse = (FtpWebResponse) webex.Response;
					throw new Exception(ftpResponse.StatusDescription, webex);
				}
				finally
				{
					if (requestStream != null)
					{
						requestStream.Close();
					}
				}
			}
		}

		public void Download(string filePath, string destinationFilePath)
		{
			// The local file is created or truncated before the request is sent, so a failed
			// download leaves it empty or partial.
			using (Stream fileStream = new FileStream(destinationFilePath, FileMode.Create))
			{
				string uri = "ftp://" + ipAddressValue + "/" + filePath;
				var reqFTP = (FtpWebRequest) FtpWebRequest.Create(uri);
				reqFTP.Method = WebRequestMethods.Ftp.DownloadFile;
				reqFTP.UseBinary = true;
				reqFTP.Credentials = new NetworkCredential(ftpUsernameValue, ftpPasswordValue);
                reqFTP.KeepAlive = false;

				using (var response = (FtpWebResponse) reqFTP.GetResponse())
				{
					using (Stream responseStream = response.GetResponseStream())
					{
						const int bufferSize = 2048;
						var buffer = new byte[bufferSize];
						int readCount = responseStream.Read(buffer, 0, bufferSize);
						while (readCount > 0)
						{
							fileStream.Write(buffer, 0, readCount);
							readCount = responseStream.Read(buffer, 0, bufferSize);
						}
					}
				}
			}
		}

		public bool CreateDirectory(string directoryPath)
		{
			bool returnValue = false;
            // A server refusal, such as a folder that already exists, surfaces from GetResponse as
            // a WebException rather than as a false result.
            var ftpWebRequest = (FtpWebRequest) WebRequest.Create("ftp://" + ipAddressValue + "/" + directoryPath);
			ftpWebRequest.Credentials = new NetworkCredential(ftpUsernameValue, ftpPasswordValue);
			ftpWebRequest.Method = WebRequestMethods.Ftp.MakeDirectory;
            ftpWebRequest.KeepAlive = false;

			using (var ftpResponse = (FtpWebResponse) ftpWebRequest.GetResponse())
			{
                // The result is true only when the status code reports the path as created; any
                // other code gives false.
                if (ftpResponse.StatusCode == FtpStatusCode.PathnameCreated)
                {
                    returnValue = true;
                }
			}

			return returnValue;
		}

		/// <summary>
		/// This call gets the ipaddress, FTP port and username and password credentials for the connection string and server
		/// </summary>
		private void GetFtpConnectionInfo()
		{
			var dal = new FtpDataAccess(connectionStringValue);

			// The address is taken only when it is non-empty, so otherwise ipAddressValue keeps
			// its empty starting value; the port is always copied.
			IpPort ipTableInfo = dal.GetIPAddress(serverIDValue);

			string ipAddress = ipTableInfo.IPAddress;

			//If the IP address is stored in a physical IP Address fields
			//set the local variable to that value.
			//
			if (!String.IsNullOrEmpty(ipAddress))
			{
				ipAddressValue = ipAddress;
			}

			ftpPortValue = ipTableInfo.FTPPort;

			ftpUsernameValue = string.Empty;
			ftpPasswordValue = string.Empty;

            // The username and password are filled in place through ref; anything
            // GetServerCredentials leaves unset stays empty because of the reset just above.
            dal.GetServerCredentials(serverIDValue, CredentialTypeEnum.FTP, ref ftpUsernameValue, ref ftpPasswordValue);
		}
	}
}
