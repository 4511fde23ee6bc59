using System;
using System.Data;
using System.Web;
using LandaRen.Core.Servers;
using LandaRen.Core.Hospitals.DataAccess;
using System.Data.SqlClient;

namespace LandaRen.Core.Hospitals
{
    /// <summary>
    /// Wraps HospitalDataAccess for hospitals, departments and teams. The connection string chosen
    /// by the constructor is used only by GetHospitalList; every other instance method reads
    /// CurrentServer.VoicertDb directly.
    /// </summary>
    public class Hospital
    {
        /// <summary>
        /// Class constructor to be used when referencing a SAAS (Software as a Service) connection string.
        /// SAAS allows databases to live together on the same server, but connected to different connection strings.
        /// </summary>
        /// <param name="connectionString">A string that contains information on how to connect to a specific SQL Server</param>
        public Hospital(string connectionString)
        {
            // CurrentServer stays null with this constructor, so every instance method except
            // GetHospitalList throws NullReferenceException here. The static description methods
            // take their own connection string instead.
            ConnectionString = connectionString;
        }

        /// <summary>
        /// Class constructor to be used when referencing a Server Object
        /// which contains Connection Strings as well as other information.
        /// </summary>
        /// <param name="curServer">A Server object</param>
        public Hospital(LandaRen.Core.Servers.Server curServer)
        {
            CurrentServer = curServer;
            // The server's Voicert database becomes the connection string, so both constructors
            // lead GetHospitalList to a connection string.
            ConnectionString = CurrentServer.VoicertDb;
        }

        /// <summary>
        /// A string that contains information on how to connect to a specific SQL Server
        /// </summary>
        private string ConnectionString { get; set; }
        
        /// <summary>
        /// An object that encapsulates all known information about a LandaRen Server
        /// </summary>
        protected LandaRen.Core.Servers.Server CurrentServer { get; set; }

        /// <summary>
        /// Gets a dataset(s) of Hospitals available to a client.
        /// </summary>
        /// <returns>A dataset of Hospitals</returns>
        public HospitalDataSet GetHospitalInfrastructure()
        {
            // Needs the Server constructor; CurrentServer is null after the connection string
            // constructor.
            HospitalDataAccess objHospitalData = new HospitalDataAccess(CurrentServer.VoicertDb);

            return objHospitalData.GetHospitalInfrastructure();
        }

        /// <summary>
        /// Gets a dataset of hospitals
        /// </summary>
        /// <returns>A dataset of hospitals</returns>
        public DataSet GetHospitalList()
        {
            DataSet objDataSet = new DataSet();
            HospitalDataAccess objHospitalData = new HospitalDataAccess(ConnectionString);
            // The data layer fills the DataSet passed by reference, so it is created here first.
            objHospitalData.GetHospitalList(ref objDataSet);

            return objDataSet;
        }

        /// <summary>
        /// Gets a dataset(s) of Hospitals available to a client.
        /// </summary>
        /// <returns>A dataset of Hospitals</returns>
        public HospitalDataSet.HospitalsDataTable GetHospitals()
        {
            HospitalDataAccess objHospitalData = new HospitalDataAccess(CurrentServer.VoicertDb);

            return objHospitalData.GetHospitals();
        }

        /// <summary>
        /// Gets a dataset(s) of Hospitals available to a client.
        /// </summary>
        /// <returns>A dataset of Hospitals</returns>
        public HospitalDataSet.HospitalsDataTable GetCustomerHospitals()
        {
            HospitalDataAccess objHospitalData = new HospitalDataAccess(CurrentServer.VoicertDb);

            return objHospitalData.GetCustomerHospitals();
        }

        /// <summary>
        /// Gets the department's description.
        /// </summary>
        /// <param name="hospitalID">A string containing the hospital ID. "100", "300"</param>
        /// <param name="departmentID">A string containing the department ID. Radiology "100", Obstetrics "300"</param>
        /// <param name="voicertConnectionString">A string containing a connection string to the Voicert database</param>
        public static string GetDepartmentDescription(string hospitalID, string departmentID, string voicertConnectionString)
        {
            // A static overload for callers with no Hospital instance or Server object.
            HospitalDataAccess objHospitalData = new HospitalDataAccess(voicertConnectionString);

            return objHospitalData.GetDepartmentDescription(hospitalID, departmentID);
        }

        /// <summary>
        /// Gets the department's description.
        /// </summary>
        /// <param name="hospitalID">A string containing the hospital ID. "100", "300"</param>
        /// <param name="departmentID">A string containing the department ID. Radiology "100", Obstetrics "300"</param>
        public string GetDepartmentDescription(string hospitalID, string departmentID)
        {
            // Gives the same result as the static overload, but against the current server's
            // Voicert database.
            HospitalDataAccess objHospitalData = new HospitalDataAccess(CurrentServer.VoicertDb);

            return objHospitalData.GetDepartmentDescription(hospitalID, departmentID);
        }

        /// <summary>
        /// Gets the hospital's description.
        /// </summary>
        /// <param name="hospitalID">A string containing the hospital ID. "100", "300"</param>
        /// <param name="voicertConnectionString">A string containing a connection string to the Voicert database</param>
        public static string GetHospitalDescription(string hospitalID, string voicertConnectionString)
        {
            // A static overload for callers that only hold a connection string.
            HospitalDataAccess objHospitalData = new HospitalDataAccess(voicertConnectionString);

            return objHospitalData.GetHospitalDescription(hospitalID);
        }

        /// <summary>
        /// Gets the hospital's description.
        /// </summary>
        /// <param name="hospitalID">A string containing the hospital ID. "100", "300"</param>
        public string GetHospitalDescription(string hospitalID)
        {
            HospitalDataAccess objHospitalData = new HospitalDataAccess(CurrentServer.VoicertDb);

            return objHospitalData.GetHospitalDescription(hospitalID);
        }

        /// <summary>
        /// Gets the team's description.
        /// </summary>
        /// <param name="team">A string containing the team. "consult", "medview"</param>
        /// <param name="voicertConnectionString">A string containing a connection string to the Voicert database</param>
        /// <returns>Team's description</returns>
        public static string GetTeamDescription(string team, string voicertConnectionString)
        {
            // Team is a name such as "consult", not a numeric ID.
            HospitalDataAccess objHospitalData = new HospitalDataAccess(voicertConnectionString);

            return objHospitalData.GetTeamDescription(team);
        }

        /// <summary>
        /// Gets the team's description.
        /// </summary>
        /// <param name="team">A string containing the team. consult, medview</param>
        /// <returns>Team's description</returns>
        public string GetTeamDescription(string team)
        {
            HospitalDataAccess objHospitalData = new HospitalDataAccess(CurrentServer.VoicertDb);

            return objHospitalData.GetTeamDescription(team);
        }

        /// <summary>
        /// Updates a hospital
        /// </summary>
        /// <param name="hospitalID">A string containing the original hospital ID</param>
        /// <param name="updateHospitalID">A string containing the new hospital ID</param>
        /// <param name="updateHospitalName">A string containing the new hospital name</param>
        /// <returns>A boolean value describing whether or not the update was successful.</returns>
        public bool Update(string hospitalID, string updateHospitalID, string updateHospitalName)
        {
            HospitalDataAccess objHospitalData = new HospitalDataAccess(CurrentServer.VoicertDb);

            // Both the ID and the name can change here; hospitalID picks the row and
            // updateHospitalID is the ID it gets afterwards.
            return objHospitalData.Update(hospitalID, updateHospitalID, updateHospitalName);
        }

        /// <summary>
        /// Deletes a hospital.
        /// </summary>
        /// <param name="hospitalID">A string containing the hospital ID to delete</param>
        public void Delete(string hospitalID)
        {
            HospitalDataAccess objHospitalData = new HospitalDataAccess(CurrentServer.VoicertDb);

            // Reports no result, unlike Update and AddHospital; any failure from the data layer
            // reaches the caller.
            objHospitalData.Delete(hospitalID);
        }

        /// <summary>
        /// Adds a hospital
        /// </summary>
        /// <param name="hospitalID">A string containing the hospital ID to add</param>
        /// <param name="hospitalName">A string containing the hospital name to add</param>
        /// <returns>A boolean value describing whether or not the hospital add was successful</returns>
        public bool AddHospital(string hospitalID, string hospitalName)
        {
            HospitalDataAccess objHospitalData = new HospitalDataAccess(CurrentServer.VoicertDb);

            return objHospitalData.AddHospital(hospitalID, hospitalName);
        }
    }
}
