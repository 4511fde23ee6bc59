/*
 * Looks up the tracking-number directory configured for a server through the System_GetTrackNoDir
 * procedure.
 */
using System;
using System.Data;
using System.Data.Common;
using Microsoft.Practices.EnterpriseLibrary.Data;
using Microsoft.Practices.EnterpriseLibrary.Data.Sql;

namespace LandaRen.Core.Utilities.DataAccess
{
    public class SystemTableDataAccess
    {
        public string ConnectionString { get; set; }

        /// <summary>
        /// This is the connectionstring for the database on the CurrentServer
        /// that has the Webuser table.
        /// </summary>
        public SystemTableDataAccess(string connectionString)
        {
            ConnectionString = connectionString;
        }


        public string GetTrackingNumberDirectory(Int32 serverID)
        {
            SqlDatabase sqlDb = new SqlDatabase(ConnectionString);
            DbCommand cmd = sqlDb.GetStoredProcCommand("System_GetTrackNoDir");
            sqlDb.AddInParameter(cmd, "ServerID", DbType.Int32, serverID);
            // The as cast yields null when no row comes back, when the value is DBNull, or when it
            // is not a string, so callers must handle null.
            return sqlDb.ExecuteScalar(cmd) as string;
        }
    }
}
