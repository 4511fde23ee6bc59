/*
 * Reads patient visit identifiers, patient detail rows and a patient note from SQL Server through
 * Enterprise Library stored procedure calls. Each method builds its own SqlDatabase from the
 * passed connection string and wraps one stored procedure command in a using block. It then binds
 * Int32 input parameters and either fills a fresh typed PatientDataSet table or reads a single
 * scalar.
 */
using System.Data;
using Microsoft.Practices.EnterpriseLibrary.Data;
using System.Data.Common;
using Microsoft.Practices.EnterpriseLibrary.Data.Sql;

namespace LandaRen.Core.Patients.DataAccess
{
    public static class PatientDataAccess
    {
        public static PatientDataSet.PatientIdsRow GetPatientVisitIds(int trackingNumber, int patientNumber, string connectionString)
        {
            var db = new SqlDatabase(connectionString);

            using (DbCommand command = db.GetStoredProcCommand("Patients_GetVisitIDs"))
            {
                var data = new PatientDataSet();
                db.AddInParameter(command, "TrackingNumber", DbType.Int32, trackingNumber);
                db.AddInParameter(command, "PatientNumber", DbType.Int32, patientNumber);
                // Passing the typed table's name makes LoadDataSet fill PatientIds itself rather
                // than a new generic table.
                db.LoadDataSet(command, data, data.PatientIds.TableName);
                // Indexing row 0 of an empty table throws instead of returning null, so a number
                // pair with no match surfaces as an exception.
                return data.PatientIds[0];
            }
        }

        public static PatientDataSet.PatientsRow GetPatientByHL7VisitID(int hl7VisitId, string connectionString)
        {
            var db = new SqlDatabase(connectionString);

            using (DbCommand command = db.GetStoredProcCommand("Patients_GetDataByHL7VisitID"))
            {
                var data = new PatientDataSet();
                db.AddInParameter(command, "HL7VisitID", DbType.Int32, hl7VisitId);
                db.LoadDataSet(command, data, data.Patients.TableName);
                return data.Patients[0];
            }
        }

        public static PatientDataSet.PatientsRow GetPatientByVisitID(int visitId, string connectionString)
        {
            var db = new SqlDatabase(connectionString);

            using (DbCommand command = db.GetStoredProcCommand("Patients_GetDataByVisitID"))
            {
                var data = new PatientDataSet();
                db.AddInParameter(command, "VisitID", DbType.Int32, visitId);
                db.LoadDataSet(command, data, data.Patients.TableName);
                return data.Patients[0];
            }
        }
        public static string GetPatientNote(int trackingNumber, int patientNumber, string connectionString)
        {
            var db = new SqlDatabase(connectionString);

            using (DbCommand command = db.GetStoredProcCommand("VCNotes_GetNoteForPatient"))
            {
                db.AddInParameter(command, "TrackingNumber", DbType.Int32, trackingNumber);
                db.AddInParameter(command, "PatientNumber", DbType.Int32, patientNumber);
                // ExecuteScalar yields null when no row comes back, which the cast passes on as a
                // null string; a database NULL arrives as DBNull and makes the cast throw.
                return (string)db.ExecuteScalar(command);
            }
        }
    }
}
