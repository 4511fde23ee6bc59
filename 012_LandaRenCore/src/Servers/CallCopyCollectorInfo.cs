/*
 * Gives callers one place to read, add, change and remove collector rows, and to check that the
 * expected tables exist. Each method builds a new data-access object from the stored connection
 * string and passes its argument straight through. No state except that string is kept between
 * calls, and every call opens its own connection.
 */
using System.Collections.Generic;
using System.Data.SqlClient;
using LandaRen.Core.Servers.DataAccess;

namespace LandaRen.Core.Servers
{
	public class CallCopyCollectorInfo
	{
		// ***************************************************************
		// Methods and Properties
		// ***************************************************************
		public string ConnectionString
		{
			get;
			set;
		}

		// ***************************************************************
		// Constructor
		// ***************************************************************
		public CallCopyCollectorInfo( string connectionString )
		{
			// The string is not checked here. An empty or bad value only fails when a later method
			// opens its connection.
			ConnectionString = connectionString;
		}

		// ***************************************************************
		// Public methods
		// ***************************************************************
		public CallCopyCollector GetCollector( int collectorID )
		{
			CallCopyCollectorDataAccess cca = new CallCopyCollectorDataAccess( ConnectionString );
			return cca.GetCollector( collectorID );
		}

		public List<CallCopyCollector> GetCollectors()
		{
			CallCopyCollectorDataAccess cca = new CallCopyCollectorDataAccess( ConnectionString );
			return cca.GetCollectors();
		}

		/// <summary>
		/// Despite its name, this removes a collector row by its ID. An ID with no matching row
		/// deletes nothing and raises no error.
		/// </summary>
		public void DeleteNode( int collectorID )
		{
			CallCopyCollectorDataAccess cca = new CallCopyCollectorDataAccess( ConnectionString );
			cca.DeleteCollector( collectorID );
		}

		public void UpdateCollectorInfo( CallCopyCollector collector )
		{
			CallCopyCollectorDataAccess cca = new CallCopyCollectorDataAccess( ConnectionString );
			cca.UpdateCollectorInfo( collector );

		}

		public void InsertCollector( CallCopyCollector collector )
		{
			CallCopyCollectorDataAccess cca = new CallCopyCollectorDataAccess( ConnectionString );
			cca.InsertCollector( collector );
		}

		public bool DoesCallCopyCollectorsExist()
		{
			CallCopyCollectorDataAccess cca = new CallCopyCollectorDataAccess( ConnectionString );
			return cca.DoesCallCopyCollectorsExistOnVoicert();
		}

		public bool DoesConnectionToRecordingsTableWork()
		{
			CallCopyCollectorDataAccess cca = new CallCopyCollectorDataAccess( ConnectionString );
			return cca.DoesConnectionToRecordingsTableWork();
		}
	}
}
