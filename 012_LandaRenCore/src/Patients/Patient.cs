/*
 * Builds a Patient for a tracking number and patient number by first looking up the visit
 * identifiers and then loading the patient record through whichever identifier exists.
 * GetIndexedPatient prefers the HL7 visit ID over the internal visit ID and returns null when the
 * lookup row has neither. LoadFromRow copies the typed row into the plain properties. Comments for
 * a patient come straight from the note lookup with no mapping.
 */
using LandaRen.Core.Patients.DataAccess;
using System;

namespace LandaRen.Core.Patients
{
    public class Patient
    {
        #region Properties
        public int VisitID { get; set; }
	    	
        public int HL7VisitID { get; set; }
	    	
        public string FullName { get; set; }
	    	
        public string FirstName { get; set; }
	    	
        public string LastName { get; set; }
	    	
        public string AccountNumber { get; set; }
	    	
        public string MedicalRecordNumber { get; set; }
	    	
        public DateTime DOB { get; set; }
	    	
        public DateTime AdmitDate { get; set; }
	    	
        public string InsuranceCompanyName { get; set; }
	    	
        public string PolicyNumber { get; set; }


        public string SiteID { get; set; }
        #endregion

        public static Patient GetIndexedPatient(int trackingNumber, int patientNumber, string connectionString)
        {
            PatientDataSet.PatientsRow patientData;
            PatientDataSet.PatientIdsRow visitIds = PatientDataAccess.GetPatientVisitIds(trackingNumber, patientNumber, connectionString);
            // Both IDs null means the numbers map to no visit, so null is returned before any
            // second query runs.
            if (visitIds.IsHL7_VisitIDNull() && visitIds.IsVisitIDNull())
                return null;

            // When both IDs are present the HL7 one wins: a row with HL7_VisitID 500 and VisitID
            // 42 loads by 500 and never queries by 42.
            if (!visitIds.IsHL7_VisitIDNull())
                patientData = PatientDataAccess.GetPatientByHL7VisitID(visitIds.HL7_VisitID, connectionString);
            else
                patientData = PatientDataAccess.GetPatientByVisitID(visitIds.VisitID, connectionString);

            return LoadFromRow(patientData);
        }

        public static string GetPatientComments(int trackingNumber, int patientNumber, string connectionString)
        {
            return PatientDataAccess.GetPatientNote(trackingNumber, patientNumber, connectionString);
        }
        /// <summary>
        /// Null string columns become string.Empty so callers never see null text, while null dates
        /// and IDs are skipped and keep their defaults, DateTime.MinValue and 0.
        /// </summary>
        private static Patient LoadFromRow(PatientDataSet.PatientsRow row)
        {
            if (row == null) return null;

            var output = new Patient();

            output.AccountNumber = row.IsPatientAccountNumberNull() ? string.Empty : row.PatientAccountNumber;
            if (!row.IsAdmitDateNull()) output.AdmitDate = row.AdmitDate;

            if (!row.IsPatientDobNull()) output.DOB = row.PatientDob;
            output.FirstName = row.IsPatientFirstNameNull() ? string.Empty : row.PatientFirstName;
            output.FullName = row.IsPatientNameNull() ? string.Empty : row.PatientName;

            if (!row.IsHL7_VisitIDNull()) output.HL7VisitID = row.HL7_VisitID;

            output.InsuranceCompanyName = row.IsInsuranceCompanyNameNull() ? string.Empty : row.InsuranceCompanyName;
            output.LastName = row.IsPatientLastNameNull() ? string.Empty : row.PatientLastName;
            output.MedicalRecordNumber = row.IsMedicalRecordNumberNull() ? string.Empty : row.MedicalRecordNumber;
            output.PolicyNumber = row.IsPolicyNumberNull() ? string.Empty : row.PolicyNumber;
            output.SiteID = row.IsSiteIDNull() ? string.Empty : row.SiteID;

            if (!row.IsVisitIDNull()) output.VisitID = row.VisitID;

            return output;
        }
    }
}
