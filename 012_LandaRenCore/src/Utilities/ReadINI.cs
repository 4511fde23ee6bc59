using System;
using LandaRen.Core.Utilities.DataAccess;

namespace LandaRen.Core.Utilities
{
    public static class ReadINI
    {
        /// <summary>
        /// Provide a cross domain method to return the value of a key in an ini file
        /// </summary>
        /// <param name="Filename">Filename that would be located in directory specified in APIController.config</param>
        public static string GetValue(string connectionString, string Filename, string Application, String Name)
        {
            return ReadINIDataAccess.GetIniValue(connectionString, Filename, Application, Name);
        }
    }
}
