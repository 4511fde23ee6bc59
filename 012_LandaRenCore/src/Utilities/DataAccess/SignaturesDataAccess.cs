/*
 * Reads and changes a user's stored signatures through two stored procedures, building a new
 * SqlDatabase from ConnectionString on each call.
 */
using System;
using System.Data;
using System.Data.Common;
using Microsoft.Practices.EnterpriseLibrary.Data;
using Microsoft.Practices.EnterpriseLibrary.Data.Sql;
using System.Data.SqlClient;

namespace LandaRen.Core.Utilities.DataAccess
{
    public class SignaturesDataAccess
    {
        /// <summary>
        /// Publicly settable and read on every call, so changing it sends later queries to another
        /// database.
        /// </summary>
        public string ConnectionString { get; set; }

        /// <summary>
        /// This is the connectionstring for the database on the CurrentServer
        /// that has the Webuser table.
        /// </summary>
        public SignaturesDataAccess(string connectionString)
        {
            ConnectionString = connectionString;
        }

        public DataSet GetSignaturesForUser(string userID)
        {
            SqlDatabase sqlDB = new SqlDatabase(ConnectionString);
            DbCommand cmd = sqlDB.GetStoredProcCommand("GetRHASignatures");
            sqlDB.AddInParameter(cmd, "RHA_ID", DbType.String, userID);

            DataSet ds = new DataSet();
            // Results load into a table named "Signatures" in a fresh DataSet, so callers must
            // look the table up by that name.
            sqlDB.LoadDataSet(cmd, ds, "Signatures");
            return ds;            
        }        

        /// <summary>
        /// Passes the key and user ID to the procedure, which decides what "active" means for the
        /// user's other signatures.
        /// </summary>
        public void SetActiveSignature(int keyID, string userID)
        {
            SqlDatabase sqlDB = new SqlDatabase(ConnectionString);
            DbCommand cmd = sqlDB.GetStoredProcCommand("SetActiveRHASignature");
            sqlDB.AddInParameter(cmd, "KeyID", DbType.Int32, keyID);
            sqlDB.AddInParameter(cmd, "RHA_ID", DbType.String, userID);
            sqlDB.ExecuteNonQuery(cmd);
        }
    }
}
