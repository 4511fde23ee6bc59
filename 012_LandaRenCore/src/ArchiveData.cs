using System;
using System.Diagnostics;
using System.Web;
using LandaRen.Core.Archive.DataAccess;
using LandaRen.Core.Utilities;

namespace LandaRen.Core
{
    public class ArchiveData
    {
        public ArchiveData() 
        {
            DatabaseSource = DatabaseSources.NONE;
            ArchiveDateString = string.Empty;
        }

        /// <summary>
        /// Gets and sets the tracking number for this instance
        /// </summary>
        public int TrackingNumber { get; set; }

        /// <summary>
        /// Gets or sets the transaction team for the tracking number
        /// </summary>
        public string TransactionTeam { get; set; }

        /// <summary>
        /// Gets or sets the DatabaseSource for this object for the Database where the data is located.
        /// </summary>
        public DatabaseSources DatabaseSource { get; set; }

        /// <summary>
        /// Gets or sets the string value of the archive date
        /// </summary>
        public string ArchiveDateString { get; set; }

        /// <summary>
        /// Sets the Archive Date value in the Database.
        /// </summary>
        /// <param name="archiveDateString">The value to set the Archive Date to</param>
        /// <param name="connectionString">The database connection string to use when setting the data</param>
        public void SetArchiveDateStatusValue(string archiveDateString, string connectionString)
        {
            try
            {
                string dbSource; 

                switch (DatabaseSource)
                {
                    case DatabaseSources.VSERVER:
                        dbSource = "VSERVER";
                        break;
                    case DatabaseSources.VOICERT:
                        dbSource = "VOICERT";
                        break;
                    default:
                        throw new Exception("Database is invalid");
                }

                ArchiveDataAccess.SetArchiveDate(TrackingNumber, archiveDateString, dbSource, connectionString);
            }
            catch (Exception ex)
            {
                Log.LogEvent("ArvhieData.SetArchiveDateStatusValue", string.Format("Tracking Number: {0}; Error: {1}", TrackingNumber.ToString(), ex.ToString()), "General", 1, 500, TraceEventType.Error);
            }
        }

        /// <summary>
        /// Gets an instance of the ArchiveDate class based on the tracking number passed in
        /// </summary>
        /// <param name="trackingNumber">Tracking Number of the transaction to return the ArchiveData instance of</param>
        /// <param name="connectionString">The database connection string to use when looking up the data</param>
        /// <returns>ArchiveData instance</returns>
        public static ArchiveData GetArchiveData(int trackingNumber, string connectionString)
        {
            ArchiveData returnValue = new ArchiveData();
            returnValue.TrackingNumber = trackingNumber;

            try
            {
                System.Data.DataTable results = ArchiveDataAccess.GetArchiveData(trackingNumber, connectionString);

                if (results != null)
                {
                    //Populate ArchiveDateString
                    returnValue.ArchiveDateString = results.Rows[0].ItemArray[0] == DBNull.Value ? string.Empty : results.Rows[0].ItemArray[0].ToString();

                    //Populate which database this archive date is in
                    switch (results.Rows[0].ItemArray[1].ToString().ToUpper())
                    {
                        case "VOICERT":
                            returnValue.DatabaseSource = DatabaseSources.VOICERT;
                            break;
                        case "VSERVER":
                            returnValue.DatabaseSource = DatabaseSources.VSERVER;
                            break;
                        default:
                            Log.LogEvent("ArvhieData.GetArchiveData", string.Format("Tracking Number: {0}; Error: {1}", trackingNumber.ToString(), "Invalid database name."), "General", 1, 500, TraceEventType.Warning);
                            returnValue.DatabaseSource = DatabaseSources.NONE;
                            returnValue.ArchiveDateString = "ERROR";
                            break;
                    }
                }

                returnValue.TransactionTeam = Transactions.Transaction.GetTransactionTeam(trackingNumber, connectionString);
            }
            catch (Exception ex)
            {
                Log.LogEvent("ArvhieData.GetArchiveData", string.Format("Tracking Number: {0}; Error: {1}", trackingNumber.ToString(), ex.ToString()), "General", 1, 500, TraceEventType.Error);

                returnValue.DatabaseSource = DatabaseSources.NONE;
                returnValue.ArchiveDateString = "ERROR";
            }

            return returnValue;
        }

        /// <summary>
        /// Helper method to determine if the transaction is archived
        /// </summary>
        /// <param name="trackingNumber">Tracking Number of the transaction to check</param>
        /// <param name="connectionString">The database connection string to use when looking up the data</param>
        /// <returns>Whether or not it is archived</returns>
        public static bool IsTransactionArchived(int trackingNumber, string connectionString)
        {
            var archiveDateString = ArchiveData.GetArchiveData(trackingNumber, connectionString).ArchiveDateString.ToUpper();
            switch (archiveDateString)
            {
                case "":
                case "HOLD":
                    return false;
                default:
                    return true;
            }
        }
    }
}
