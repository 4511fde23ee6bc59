/*
 * Defines serializable data objects for field lists with status flags, a login result with account
 * and upload settings, and a recording record that nests both field lists. The list wrappers and
 * RecordingData set up their lists and an empty ErrorCode in their constructors, so a newly built
 * object can be filled without null checks. Members that no constructor sets keep their type
 * defaults.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using static LandaRen.Core.Flags.DataAccess.FlagDataSet;


namespace LandaRen.TraceVoice.Lib.ServiceObjects
{
    #region GetStandardFieldsList and GetCustomFieldsList web methods

    [Serializable]
    public class StandardFields
    {
        public bool Succeeded { get; set; }
        public bool MissingRequiredFields { get; set; }
        public string ErrorCode { get; set; }
        public List<StandardField> Fields { get; set; }

        /// <summary>
        /// Creating the list here lets callers add fields straight away, though the public setter
        /// can still replace it, including with null.
        /// </summary>
        public StandardFields()
        {
            Fields = new List<StandardField>();
            ErrorCode = "";
        }
    }

    [Serializable]
    public class CustomField
    {
        public int FieldID { get; set; }
        public string FieldName { get; set; }
        public string FieldType { get; set; }
        public string DefaultValue { get; set; }
        public string SavedValue { get; set; }
        public bool Required { get; set; }
        /// <summary>
        /// Not set by any constructor, so it stays null until assigned, unlike the Fields lists of
        /// the wrappers.
        /// </summary>
        public List<string> ComboItems { get; set; }

    }

    [Serializable]
    public class CustomFields
    {
        public bool Succeeded { get; set; }
        public bool MissingRequiredFields { get; set; }
        public string ErrorCode { get; set; }
        public List<CustomField> Fields { get; set; }

        public CustomFields()
        {
            Fields = new List<CustomField>();
            ErrorCode = "";
        }

    }

    #endregion  

    #region Login Object

    /// <summary>
    /// Has no constructor, so until set its strings are null, FTPPort is 0 and the booleans are
    /// false.
    /// </summary>
    [Serializable]
    public class LoginResponse
    {
        public bool IsValidUser { get; set; }
        public bool IsAuthenticated { get; set; }
        public bool IsActiveUser { get; set; }
        public bool UserMustChangePassword { get; set; }
        public string UserHomeTeam { get; set; }
        public string DomainLogon { get; set; }
        public string UserFullName { get; set; }
        public string UserEmail { get; set; }
        public string UserID { get; set; }
        public string Password { get; set; }
        public string FTPServerIPAddress { get; set; }
        public string FTPUserName { get; set; }
        public string FTPPassword { get; set; }
        public int FTPPort { get; set; }
        public bool RestUploadEnabled { get; set; }
        public string RestServiceUrl { get; set; }
        public string ErrorMessage { get; set; }
        /// <summary>
        /// Typed table from FlagDataSet, reachable unqualified through the using static directive.
        /// </summary>
        public ApplicationFlagsDataTable UserAndTeamFlags { get; set; }
    }

    #endregion 

    #region StandardField object

    [Serializable]
    public class StandardField
    {
        public string Description { get; set; }
        public int FieldID { get; set; }
        public string SavedValue { get; set; }
        public bool Required { get; set; }
    }

    #endregion

    #region Recording data

    [Serializable]
    public class RecordingData
    {
        /// <summary>
        /// Transient to hold the status of the data object at the server
        /// </summary>
        public bool Succeeded { get; set; }

        /// <summary>
        /// Transient to hold the status of the data object handling
        /// </summary>
        public bool SavedToServer { get; set; }

        public string TransactionType { get; set; }
        public string SubTransactionType { get; set; }
        public string ErrorCode { get; set; }
        public string UserID { get; set; }
        public string UserHomeTeam { get; set; }
        public int ServerID { get; set; }

        /// <summary>
        /// Durations are kept as strings, and nothing here checks their format.
        /// </summary>
        public string Duration { get; set; }
        public string DurationWithPauses { get; set; }


        public string TrackNo { get; set; }

        public string HL7VisitID { get; set; }
        public string VisitID { get; set; }

        /// <summary>
        /// Untyped list that the constructor does not create, so it is null until assigned.
        /// </summary>
        public ArrayList NotificationItems { get; set; }
        public string NotificationMessage { get; set; }
        public string Comment { get; set; }

        /// <summary>
        /// Defaults to DateTime.MinValue when never assigned.
        /// </summary>
        public DateTime CreatedDate { get; set; }

        
        public StandardFields StandardFieldsList { get; set; }
        public CustomFields CustomFieldsList { get; set; }

        /// <summary>
        /// Builds both nested wrappers, whose own constructors create their empty Fields lists, so
        /// new RecordingData().StandardFieldsList.Fields.Count is 0 rather than a null reference.
        /// </summary>
        public RecordingData()
        {
            StandardFieldsList = new StandardFields();
            CustomFieldsList = new CustomFields();
            ErrorCode = "";
        }
    }
    #endregion


}
