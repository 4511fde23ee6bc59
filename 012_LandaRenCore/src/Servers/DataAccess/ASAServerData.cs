/*
 * Plain data holder for a server's ID, peer IP, name and VPN status.
 */
namespace LandaRen.Core.Servers.DataAccess
{
	public class ASAServerData
	{
		public int ServerID
		{
			get;
			set;
		}

		public string PeerIP
		{
			get;
			set;
		}

		public string ServerName
		{
			get;
			set;
		}

		public string VPNStatus
		{
			get;
			set;
		}
	}
}
