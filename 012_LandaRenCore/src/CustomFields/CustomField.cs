/*
 * Loads custom field definitions through CustomFieldsDataAccess and turns each returned
 * UserCustomFieldsRow into a CustomField. Each static getter builds its own data access object
 * from the given connection string, fetches rows by field id, by user or by team, and maps them
 * through LoadFromRow. The list getters skip rows that map to null, so they return an empty list
 * rather than null when nothing matches.
 */
using System.Collections.Generic;
using LandaRen.Core.CustomFields.DataAccess;

namespace LandaRen.Core.CustomFields
{
    public class CustomField
    {
        public int FieldID { get; set; }
        public string FieldType { get; set; }
        public string FieldName { get; set; }
        public string DefaultValue { get; set; }
        public bool IsRequired { get; set; }
        public string RecordType { get; set; }

        public static CustomField GetCustomFieldByID(int fieldId, string connectionString)
        {
            var da = new CustomFieldsDataAccess(connectionString);
            // Returns null when GetSingleField yields no row, because LoadFromRow maps a null row
            // to null.
            return LoadFromRow(da.GetSingleField(fieldId));
        }

        /// <summary>
        /// Get a list of custom fields used by a user
        /// </summary>
        public static List<CustomField> GetCustomFieldsByUser(string userId, string connectionString)
        {
            var fields = new List<CustomField>();
            var da = new CustomFieldsDataAccess(connectionString);
            // Rows come from the UserCustomFields table of the dataset that GetFieldList returns
            // for this user.
            foreach (var row in da.GetFieldList(userId).UserCustomFields)
            {
                var field = LoadFromRow(row);
                if (field != null)
                {
                    fields.Add(field);
                }
            }
            return fields;
        }

        public static List<CustomField> GetCustomFieldsByTeam(string teamId, string connectionString)
        {
            var fields = new List<CustomField>();
            var da = new CustomFieldsDataAccess(connectionString);
            // The team query yields rows of the same UserCustomFieldsRow type, so the same mapping
            // applies.
            foreach (var row in da.GetConfirmationFieldListByTeam(teamId))
            {
                var field = LoadFromRow(row);
                if (field != null)
                {
                    fields.Add(field);
                }
            }
            return fields;
        }

        /// <summary>
        /// A null DefaultValue or RecordType column becomes an empty string, so callers never see
        /// null in those two properties. FieldName and FieldType are read directly.
        /// </summary>
        private static CustomField LoadFromRow(CustomFieldsDataSet.UserCustomFieldsRow row)
        {
            if (row == null) return null;
            return new CustomField
            {
                DefaultValue = row.IsDefaultValueNull() ? string.Empty : row.DefaultValue,
                FieldID = row.FieldID,
                FieldName = row.FieldName,
                FieldType = row.FieldType,
                IsRequired = row.Required,
                RecordType = row.IsRecordTypeNull() ? string.Empty : row.RecordType
            };
        }
    }
}
