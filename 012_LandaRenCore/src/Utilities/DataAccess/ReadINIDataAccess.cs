/*
 * Reads one stored setting, selected by file name, application and name, through the
 * IniValue_GetValue procedure and returns it as a string.
 */
using System.Data;
using System.Data.Common;
using Microsoft.Practices.EnterpriseLibrary.Data;
using Microsoft.Practices.EnterpriseLibrary.Data.Sql;

namespace LandaRen.Core.Utilities.DataAccess
{
    internal class ReadINIDataAccess
	{
        public static string GetIniValue(string connectionString, string filename, string application, string name)
        {
            SqlDatabase sqlDB = new SqlDatabase(connectionString);
            DbCommand cmd = sqlDB.GetStoredProcCommand("IniValue_GetValue");
            sqlDB.AddInParameter(cmd, "FileName", DbType.String, filename);
            sqlDB.AddInParameter(cmd, "Application", DbType.String, application);
            sqlDB.AddInParameter(cmd, "Name", DbType.String, name);

            using (IDataReader dataReader = sqlDB.ExecuteReader(cmd))
            {
                string iniValue = string.Empty;
                // Only the first row is read; with no row the result is an empty string, and the
                // using block closes the reader either way.
                if (dataReader.Read())
                    iniValue = dataReader.ToString("Value");

                return iniValue;
            }
        }
	}
}
