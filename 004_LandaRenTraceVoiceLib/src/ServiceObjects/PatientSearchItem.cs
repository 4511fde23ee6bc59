/*
 * Serializable row of patient search results made of twelve string fields, all set at once by the
 * only constructor and exposed through plain get/set properties. Dates and identifiers stay as
 * strings, so no parsing or format check happens here, and null or empty values pass through
 * unchanged.
 */
using System;

namespace LandaRen.TraceVoice.Lib.ServiceObjects
{
    [Serializable]
    public class PatientSearchItem
    {
        /// <summary>
        /// Kept separate from visitID; both are stored exactly as given and neither is derived from
        /// the other.
        /// </summary>
        private string hl7VisitID;
        private string visitID;
        private string lastName;
        private string firstName;
        private string accountNumber;
        private string medicalRecordNumber;
        /// <summary>
        /// Held as text, so comparing or sorting gives text order rather than date order:
        /// "10/01/1990" sorts before "2/01/1990".
        /// </summary>
        private string dateOfBirth;
        private string admitDate;
        private string insuranceProvider;
        private string insurancePolicyNumber;
        private string siteID;
        private string patientType;

        /// <summary>
        /// All twelve parameters are strings taken by position, so swapping two arguments still
        /// compiles and silently stores values in the wrong fields. With no parameterless
        /// constructor, a serializer that needs one, such as XmlSerializer, cannot create
        /// instances.
        /// </summary>
        public PatientSearchItem(string patHl7VisitID, string patVisitID, string patLastName, string patFirstName,
                            string patAcctNo, string patMrn, string patDob, string patAdmitDate,
                            string patInsuranceProvider, string patInsurancePolicyNumber, string patSiteID, string patPatientType)
        {
            hl7VisitID = patHl7VisitID;
            visitID = patVisitID;
            lastName = patLastName;
            firstName = patFirstName;
            accountNumber = patAcctNo;
            medicalRecordNumber = patMrn;
            dateOfBirth = patDob;
            admitDate = patAdmitDate;
            insuranceProvider = patInsuranceProvider;
            insurancePolicyNumber = patInsurancePolicyNumber;
            siteID = patSiteID;
            patientType = patPatientType;
        }

        public string Hl7VisitID
        {
            get { return hl7VisitID; }
            set { hl7VisitID = value; }
        }

        public string VisitID
        {
            get { return visitID; }
            set { visitID = value; }
        }

        public string LastName
        {
            get { return lastName; }
            set { lastName = value; }
        }

        public string FirstName
        {
            get { return firstName; }
            set { firstName = value; }
        }

        public string AccountNumber
        {
            get { return accountNumber; }
            set { accountNumber = value; }
        }

        public string MedicalRecordNumber
        {
            get { return medicalRecordNumber; }
            set { medicalRecordNumber = value; }
        }

        public string DateOfBirth
        {
            get { return dateOfBirth; }
            set { dateOfBirth = value; }
        }

        /// <summary>
        /// Returns the raw string; a caller that needs a DateTime must parse it and handle null or
        /// empty input.
        /// </summary>
        public string AdmitDate
        {
            get { return admitDate; }
            set { admitDate = value; }
        }

        public string InsuranceProvider
        {
            get { return insuranceProvider; }
            set { insuranceProvider = value; }
        }

        public string InsurancePolicyNumber
        {
            get { return insurancePolicyNumber; }
            set { insurancePolicyNumber = value; }
        }

        public string SiteID
        {
            get { return siteID; }
            set { siteID = value; }
        }

        public string PatientType
        {
            get { return patientType; }
            set { patientType = value; }
        }
    }
}
