/*
 * Reads, writes and deletes per-application configuration settings through SQL Server stored
 * procedures, each keyed by an application code and a setting name. Every method builds its own
 * database object from the stored connection string, so an instance holds nothing but that string.
 * GetSettingValue also seeds missing settings: when nothing usable is stored, it writes the
 * caller's value through UpdateSettingValue and returns it. The single-value calls use Enterprise
 * Library, and the bulk read uses Dapper.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Data;
using System.Data.SqlClient;
using Microsoft.Practices.EnterpriseLibrary.Data;
using Dapper;

namespace LandaRen.Core.Utilities.DataAccess
{
   /// <summary>
   /// Has no access modifier, so it is internal and only usable inside this assembly.
   /// </summary>
   class ApplicationConfigDataAccess
   {

       public ApplicationConfigDataAccess(string connectionString)
       {
           this.ConnectionString = connectionString;
       }

       /// <summary>
       /// Read on every call, so changing it sends all later calls to the new database.
       /// </summary>
       public string ConnectionString { get; set; }

       public string GetSettingValue(ApplicationConfigTypes applicationCode, string settingName, string existingValue)
       {
           var db = new Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(this.ConnectionString);
           System.Data.Common.DbCommand dbCommand = db.GetStoredProcCommand("ApplicationConfig_GetSettingValue");

           // The enum goes as its Int32 value under the name AppCode, while the other procedures
           // in this class take ApplicationCode.
           db.AddInParameter(dbCommand, "AppCode", System.Data.DbType.Int32, applicationCode);
           db.AddInParameter(dbCommand, "SettingName", System.Data.DbType.String, settingName);

           // Convert.ToString turns both a null result (no row) and DBNull (a NULL column) into an
           // empty string, so either one reaches the branch below.
           string result = Convert.ToString(db.ExecuteScalar(dbCommand));

           //If there is no value (and this is a new install) write the input value to the config
           if (string.IsNullOrEmpty(result))
           {
               // An empty stored value is treated like a missing one: with "" stored and
               // existingValue "5", "5" is written and returned.
               result = existingValue;
               this.UpdateSettingValue(applicationCode, settingName, result);
           }

           return result;
       }

       public void UpdateSettingValue(ApplicationConfigTypes applicationCode, string settingName, string settingValue)
       {
           var db = new Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(this.ConnectionString);
           // GetSettingValue calls this to create rows that don't exist yet, as well as to change
           // existing ones.
           System.Data.Common.DbCommand dbCommand = db.GetStoredProcCommand("ApplicationConfig_InsertOrUpdate");

           db.AddInParameter(dbCommand, "ApplicationCode", System.Data.DbType.Int32, applicationCode);
           db.AddInParameter(dbCommand, "SettingName", System.Data.DbType.String, settingName);
           db.AddInParameter(dbCommand, "SettingValue", System.Data.DbType.String, settingValue);

           db.ExecuteNonQuery(dbCommand);
       }

       public void DeleteSetting(ApplicationConfigTypes applicationCode, string settingName)
       {
           var db = new Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(this.ConnectionString);
           System.Data.Common.DbCommand dbCommand = db.GetStoredProcCommand("ApplicationConfig_DeleteSetting");

           db.AddInParameter(dbCommand, "ApplicationCode", System.Data.DbType.Int32, applicationCode);
           db.AddInParameter(dbCommand, "SettingName", System.Data.DbType.String, settingName);

           db.ExecuteNonQuery(dbCommand);
       }

       public List<ApplicationConfigSetting> GetAllSettingsForApplication(ApplicationConfigTypes applicationCode )
        {
            using (var connection = new SqlConnection(this.ConnectionString))
            {
                connection.Open();

                // Dapper sends the anonymous property as the applicationCode parameter and maps
                // result columns onto ApplicationConfigSetting by name; ToList reads every row
                // before the using block disposes the connection.
                return connection.Query<ApplicationConfigSetting>("ApplicationConfig_GetAllSettingsForApplication", new { applicationCode }, commandType: CommandType.StoredProcedure).ToList();

            }

        }

    }
}
