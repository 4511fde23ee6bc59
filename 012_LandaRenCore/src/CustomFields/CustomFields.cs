/*
 * Loads one user's custom field definitions into CustomFieldEntry objects, fills in or copies
 * their saved values, and passes saves on to CustomFieldsDataAccess. GetFormList reads the
 * definition rows from the ASP.NET cache or the database and builds the private entry list that
 * both FieldList and UserCustomFields expose. LoadCustomFieldData then fills those entries in one
 * of two ways: one database query per field for a tracking and patient number, or a copy of values
 * from another entry collection. Save hands a collection straight to the data layer, which writes
 * or deletes each value depending on its IsFieldBlank flag.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Data;
using System.Linq;
using System.Web;
using System.Web.Caching;
using LandaRen.Core.CustomFields.DataAccess;
using LandaRen.Core.Servers;

namespace LandaRen.Core.CustomFields
{
	public class CustomFields
	{
		public const string ENABLE_CUSTOM_FIELDS_REQUIREMENTS = "ENABLE_CUSTOM_FIELDS_REQUIREMENTS";
		public const string ID_BOOL = "Bool";
		public const string ID_DATE = "Date";
		public const string ID_DATETIME = "DateTime";
		public const string ID_LIST = "List";
		public const string ID_NUMBER = "Num";
		public const string ID_TEXT = "Text";
		private const int TEXT_MAXLENGTH = 256;
		private bool honorRequiredFieldSetting;
		private const string CUSTOM_FIELD_LISTING = "CUSTOM_FIELD_LISTING";
		private const int CUSTOM_FIELD_CACHE_TIME_MINUTES = 10;
		/// <summary>
		/// Entries built by GetFormList. The list stays empty when the three-argument constructor
		/// gets loadCustomFieldEntries false, and then both LoadCustomFieldData overloads do
		/// nothing.
		/// </summary>
		private List<CustomFieldEntry> fieldListValue = new List<CustomFieldEntry>();
		public CustomFields(Server server, string userID)
		{
			Server = server;
			GetFormList(userID);
		}

		public CustomFields(Server server, string userID, bool loadCustomFieldEntries)
		{
			Server = server;

			if(loadCustomFieldEntries)
			{
				GetFormList(userID);
			}
		}

		/// <summary>
		/// Both properties wrap the same list in a new Collection on every read, so adding or
		/// removing through the returned collection changes fieldListValue itself.
		/// </summary>
		public Collection<CustomFieldEntry> UserCustomFields
		{
			get
			{
				return new Collection<CustomFieldEntry>(fieldListValue);
			}
		}

		private Server Server { get; set; }
		public Collection<CustomFieldEntry> FieldList
		{
			get
			{
				return new Collection<CustomFieldEntry>(fieldListValue);
			}
		}
		/// <summary>
		/// The cache key is the constant plus the user id, so "42" gives "CUSTOM_FIELD_LISTING42".
		/// Entries are appended to fieldListValue, so running this twice on one instance would list
		/// every field twice.
		/// </summary>
		private void GetFormList(string userID)
		{
			DataTable dataTable = null;
			if(HttpContext.Current != null && HttpContext.Current.Cache[CUSTOM_FIELD_LISTING + userID] != null)
			{
				// Only the field definitions are cached; each instance builds its own entries, so
				// values loaded into FieldList are not seen by other requests.
				dataTable = HttpContext.Current.Cache[CUSTOM_FIELD_LISTING + userID] as DataTable;
			}

			// With no HTTP context, as outside a web request, the database is queried on every
			// call, and the block at the end caches nothing.
			if(dataTable == null)
			{
				var customFieldsDataAccess = new CustomFieldsDataAccess(Server.VoicertDb);

				dataTable = customFieldsDataAccess.GetFieldList(userID).UserCustomFields;
			}
			foreach(CustomFieldsDataSet.UserCustomFieldsRow userCustomFields in dataTable.Rows)
			{
				// A null RecordType becomes an empty string. DefaultValue is assigned below only
				// when its column is not null; otherwise the entry keeps its own default.
				var entry = new CustomFieldEntry
							{
								FieldID = userCustomFields.FieldID,
							    IsRequired = userCustomFields.Required,
								Label = userCustomFields.FieldName,
								RecordType = userCustomFields.IsRecordTypeNull() ? string.Empty : userCustomFields.RecordType
							};
				entry.SetFieldType(userCustomFields.FieldType);
				if(!userCustomFields.IsDefaultValueNull())
				{
					entry.DefaultValue = userCustomFields.DefaultValue;
				}
				fieldListValue.Add(entry);
			}

			if(HttpContext.Current != null)
			{
				// The entry expires ten minutes after this call, with no sliding renewal.
				// Cache.Add leaves an existing item in place, so a table that came from the cache
				// keeps its first expiry.
				HttpContext.Current.Cache.Add(CUSTOM_FIELD_LISTING + userID, dataTable, null, System.DateTime.Now.AddMinutes(CUSTOM_FIELD_CACHE_TIME_MINUTES), Cache.NoSlidingExpiration, CacheItemPriority.Normal, null);
			}
		}
		/// <summary>
		/// Queries the value table that matches the entry's type for this tracking and patient
		/// number, and marks the entry blank when no value comes back. IsFieldBlank is reset first
		/// so that a flag left from an earlier load does not outlive a value that was found. Save
		/// later deletes the values of blank entries and writes the rest.
		/// </summary>
		public void SetEntryValue(ref CustomFieldEntry entry, int trackingNumber, int patientNumber)
		{
			var customFieldsDataAccess = new CustomFieldsDataAccess(Server.VoicertDb);
			entry.IsFieldBlank = false;
			switch(entry.FieldType)
			{
				case FieldTypeEnum.Boolean:
					entry.SavedBoolValue = customFieldsDataAccess.GetBoolean(entry.FieldID, trackingNumber, patientNumber);
					if(!entry.SavedBoolValue.HasValue)
						entry.IsFieldBlank = true;
					break;
				case FieldTypeEnum.Date:
				// Date and DateTime share one lookup and the same SavedDateValue. A type not
				// listed here leaves the entry's values alone and not blank.
				case FieldTypeEnum.DateTime:
					entry.SavedDateValue = customFieldsDataAccess.GetDate(entry.FieldID, trackingNumber, patientNumber);
					if(!entry.SavedDateValue.HasValue)
						entry.IsFieldBlank = true;
					break;
				case FieldTypeEnum.Dropdown:
					entry.SavedDropDownValue = customFieldsDataAccess.GetDropdown(entry.FieldID, trackingNumber, patientNumber);
					if(entry.SavedDropDownValue == null)
						entry.IsFieldBlank = true;
					break;
				case FieldTypeEnum.Number:
					entry.SavedNumberValue = customFieldsDataAccess.GetNumeric(entry.FieldID, trackingNumber, patientNumber);
					if(!entry.SavedNumberValue.HasValue)
						entry.IsFieldBlank = true;
					break;
				case FieldTypeEnum.Text:
					entry.SavedTextValue = customFieldsDataAccess.GetText(entry.FieldID, trackingNumber, patientNumber);
					if(entry.SavedTextValue == null)
						entry.IsFieldBlank = true;
					break;
			}
		}
		public void Save(Collection<CustomFieldEntry> customFieldEntries, int trackingNumber, int patientNumber)
		{
			var customFieldsDataAccess = new CustomFieldsDataAccess(Server.VoicertDb);
			customFieldsDataAccess.Save(customFieldEntries, trackingNumber, patientNumber);
		}
		/// <summary>
		/// One database round trip per field, so five fields mean five stored procedure calls.
		/// </summary>
		public void LoadCustomFieldData(int trackingNumber, int patientNumber)
		{
			for (var i = 0; i < FieldList.Count; i++)
			{
				var entry = FieldList[i];
				SetEntryValue(ref entry, trackingNumber, patientNumber);
			}
		}

		/// <summary>
		/// A value is copied only when exactly one incoming entry has the same FieldID; no match,
		/// or two or more, leaves the field as it was. The local definition's type decides which
		/// saved value is copied, and IsFieldBlank is not changed.
		/// </summary>
		public void LoadCustomFieldData(Collection<CustomFieldEntry> customFieldEntries)
		{
			for(var i = 0; i < fieldListValue.Count; i++)
			{
				// Copy of the loop index for the lambda. ToList runs the query at once, while
				// index still holds this iteration's value.
				var index = i;
				var matchingEntries = customFieldEntries.Where(item => item.FieldID == fieldListValue[index].FieldID).ToList();
				if(matchingEntries.Count() == 1)
				{
					switch(fieldListValue[i].FieldType)
					{
						case FieldTypeEnum.Text:
							fieldListValue[i].SavedTextValue = matchingEntries.First().SavedTextValue;
							break;
						case FieldTypeEnum.Date:
						case FieldTypeEnum.DateTime:
							fieldListValue[i].SavedDateValue = matchingEntries.First().SavedDateValue;
							break;
						case FieldTypeEnum.Boolean:
							fieldListValue[i].SavedBoolValue = matchingEntries.First().SavedBoolValue;
							break;
						case FieldTypeEnum.Dropdown:
							fieldListValue[i].SavedDropDownValue = matchingEntries.First().SavedDropDownValue;
							break;
						case FieldTypeEnum.Number:
							fieldListValue[i].SavedNumberValue = matchingEntries.First().SavedNumberValue;
							break;
						default:
							// A field type outside the five handled ones throws rather than being
							// skipped.
							throw new ArgumentOutOfRangeException();
					}
				}
			}
		}
	}
}
