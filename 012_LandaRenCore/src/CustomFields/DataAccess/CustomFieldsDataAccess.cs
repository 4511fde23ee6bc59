/*
 * Runs the stored procedures and SQL behind custom fields. It loads field definitions and dropdown
 * choices, reads one saved value per field, tracking number and patient number, and saves a batch
 * of values. Each public method creates its own SqlDatabase from ConnectionString, so calls share
 * no state besides that string. Reads return either typed CustomFieldsDataSet tables or single
 * values, and null means the procedure returned no row. Save runs inside one transaction; for each
 * entry it checks whether a row exists to choose between the Add and Update procedures, or deletes
 * the value when the entry is marked blank.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Data;
using System.Data.Common;
using Microsoft.Practices.EnterpriseLibrary.Data;
using Microsoft.Practices.EnterpriseLibrary.Data.Sql;
using LandaRen.Core.Utilities;

namespace LandaRen.Core.CustomFields.DataAccess
{
	public class CustomFieldsDataAccess
	{
		public string ConnectionString { get; set; }
		public CustomFieldsDataAccess(string connectionString)
		{
			ConnectionString = connectionString;
		}

		/// <summary>
		/// Fills only the UserCustomFields table of a new dataset with the definitions for the
		/// given id. CustomFields reads that table and caches it.
		/// </summary>
		public CustomFieldsDataSet GetFieldList(string rhaID)
		{
			var db = new SqlDatabase(ConnectionString);
			const string storedProcedure = "Custom.GetFields";
			var sprocCommand = db.GetStoredProcCommand(storedProcedure);
			db.AddInParameter(sprocCommand, "RHA_ID", DbType.String, rhaID);
			var formListDataSet = new CustomFieldsDataSet();
			db.LoadDataSet(sprocCommand, formListDataSet, formListDataSet.UserCustomFields.TableName);

			return formListDataSet;
		}

	    /// <summary>
	    /// Returns the same table shape as GetFieldList but selects by team. The using block
	    /// disposes the command once the table is loaded.
	    /// </summary>
	    public CustomFieldsDataSet.UserCustomFieldsDataTable GetConfirmationFieldListByTeam(string teamId)
	    {
	        var db = new SqlDatabase(ConnectionString);
	        const string storedProcedure = "Confirmation_GetCustomFieldsByTeam";
            using(DbCommand sprocCommand = db.GetStoredProcCommand(storedProcedure))
            {
                CustomFieldsDataSet formListDataSet = new CustomFieldsDataSet();
				db.AddInParameter(sprocCommand, "TeamID", DbType.String, teamId);
                db.LoadDataSet(sprocCommand, formListDataSet, formListDataSet.UserCustomFields.TableName);
                return formListDataSet.UserCustomFields;
            }
	    }

        /// <summary>
        /// Expects the procedure to return at least one row, because only the first row is returned
        /// and an empty result makes the [0] index throw.
        /// </summary>
        public CustomFieldsDataSet.UserCustomFieldsRow GetSingleField(int fieldId)
	    {
	        Database db = new SqlDatabase(ConnectionString);
	        const string storedProcedure = "Confirmation_GetSingleCustomField";
	        using(DbCommand sprocCommand = db.GetStoredProcCommand(storedProcedure))
	        {
	            var formListDataSet = new CustomFieldsDataSet();
				db.AddInParameter(sprocCommand, "FieldID", DbType.Int32, fieldId);
				db.LoadDataSet(sprocCommand, formListDataSet, formListDataSet.UserCustomFields.TableName);
	            return formListDataSet.UserCustomFields[0];
	        }
	    }

		/// <summary>
		/// Returns the choices as a typed table. GetDropdownItemRows runs the same procedure but
		/// maps each row to a CustomFieldDropdownItem.
		/// </summary>
		public CustomFieldsDataSet.DropDownItemsDataTable GetDropdownListRows(int fieldId)
		{
			var db = new SqlDatabase(ConnectionString);
			const string storedProcedure = "Custom.GetSelectFieldValues";
			var sprocCommand = db.GetStoredProcCommand(storedProcedure);
			db.AddInParameter(sprocCommand, "FieldID", DbType.Int32, fieldId);
			var formListDataSet = new CustomFieldsDataSet();
			db.LoadDataSet(sprocCommand, formListDataSet, formListDataSet.DropDownItems.TableName);
			return formListDataSet.DropDownItems;
		}

		public List<CustomFieldDropdownItem> GetDropdownItemRows(int fieldId)
		{
			var db = new SqlDatabase(ConnectionString);
			const string storedProcedure = "Custom.GetSelectFieldValues";
			var sprocCommand = db.GetStoredProcCommand(storedProcedure);
			db.AddInParameter(sprocCommand, "FieldID", DbType.Int32, fieldId);
			var domainClassList = new List<CustomFieldDropdownItem>();
			// Reads to the end of the result, so the list keeps the procedure's row order and is
			// empty when no rows come back.
			using(var dr = db.ExecuteReader(sprocCommand))
			{
				while(dr.Read())
				{
					domainClassList.Add(new CustomFieldDropdownItem
										{
											FieldID = dr.GetInt32(dr.GetOrdinal("FieldID")),
											SelectValue = dr.GetString(dr.GetOrdinal("SelectValue"))
										});
				}
			}
			return domainClassList;
		}

		public bool? GetBoolean(int fieldID, int trackingNumber, int patientNumber)
		{
			var db = new SqlDatabase(ConnectionString);
			const string storedProcedure = "Custom.GetBoolValue";
			var sprocCommand = db.GetStoredProcCommand(storedProcedure);
            
			db.AddInParameter(sprocCommand, "FieldID", DbType.Int32, fieldID);
			db.AddInParameter(sprocCommand, "TrackNo", DbType.Int32, trackingNumber);
			db.AddInParameter(sprocCommand, "PatientNo", DbType.Int32, patientNumber);

			var boolValuesDataSet = new CustomFieldsDataSet();
			db.LoadDataSet(sprocCommand, boolValuesDataSet, boolValuesDataSet.BoolValues.TableName);
			
			// No row gives null, which SetEntryValue treats as a blank field. Otherwise the first
			// row's value is used and any further rows are ignored.
			return boolValuesDataSet.BoolValues.Rows.Count == 0 ? null : (bool?) boolValuesDataSet.BoolValues[0].BoolValue;
		}

		public DateTime? GetDate(int fieldID, int trackingNumber, int patientNumber)
		{
			var db = new SqlDatabase(ConnectionString);
			const string storedProcedure = "Custom.GetDateValue";
			var sprocCommand = db.GetStoredProcCommand(storedProcedure);
			db.AddInParameter(sprocCommand, "FieldID", DbType.Int32, fieldID);
			db.AddInParameter(sprocCommand, "TrackNo", DbType.Int32, trackingNumber);
			db.AddInParameter(sprocCommand, "PatientNo", DbType.Int32, patientNumber);
			DateTime? nullableDateTime = null;
			using(var dr = db.ExecuteReader(sprocCommand))
			{
				// Only the first row is read; with no row the result stays null. ToDateTime is a
				// reader extension that takes a column name.
				if(dr.Read()) nullableDateTime = dr.ToDateTime("DateValue");
			}
			return nullableDateTime;
		}

		public double? GetNumeric(int fieldID, int trackingNumber, int patientNumber)
		{
			var db = new SqlDatabase(ConnectionString);
			const string storedProcedure = "Custom.GetNumberValue";
			var sprocCommand = db.GetStoredProcCommand(storedProcedure);
			db.AddInParameter(sprocCommand, "FieldID", DbType.Int32, fieldID);
			db.AddInParameter(sprocCommand, "TrackNo", DbType.Int32, trackingNumber);
			db.AddInParameter(sprocCommand, "PatientNo", DbType.Int32, patientNumber);
			double? value = null;
			using(var dr = db.ExecuteReader(sprocCommand))
			{
				if(dr.Read()) value = Convert.ToDouble(dr.GetValue(dr.GetOrdinal("NumberValue")));
			}
			return value;
		}

		public string GetDropdown(int fieldID, int trackingNumber, int patientNumber)
		{
			var db = new SqlDatabase(ConnectionString);
			const string storedProcedure = "Custom.GetSelectValue";
			var sprocCommand = db.GetStoredProcCommand(storedProcedure);
			db.AddInParameter(sprocCommand, "FieldID", DbType.Int32, fieldID);
			db.AddInParameter(sprocCommand, "TrackNo", DbType.Int32, trackingNumber);
			db.AddInParameter(sprocCommand, "PatientNo", DbType.Int32, patientNumber);
			string setValue = null;
			using(var dr = db.ExecuteReader(sprocCommand))
			{
				// ToString here is a reader extension that takes a column name, not
				// object.ToString. With no row the result stays null, which SetEntryValue treats
				// as blank.
				if(dr.Read()) setValue = dr.ToString("SelectValue");
			}
			return setValue;
		}

		public string GetText(int fieldID, int trackingNumber, int patientNumber)
		{
			var db = new SqlDatabase(ConnectionString);
			const string storedProcedure = "Custom.GetTextValue";
			var sprocCommand = db.GetStoredProcCommand(storedProcedure);
			db.AddInParameter(sprocCommand, "FieldID", DbType.Int32, fieldID);
			db.AddInParameter(sprocCommand, "TrackNo", DbType.Int32, trackingNumber);
			db.AddInParameter(sprocCommand, "PatientNo", DbType.Int32, patientNumber);
			string textValue = null;
			using(var dr = db.ExecuteReader(sprocCommand))
			{
				// Same pattern as GetDropdown: only the first row is used, and null means no saved
				// text.
				if(dr.Read()) textValue = dr.ToString("TextValue");
			}
			return textValue;
		}

		/// <summary>
		/// Writes or deletes every entry inside one transaction. Any exception rolls back the whole
		/// batch and is rethrown as an ApplicationException that names the tracking and patient
		/// numbers and keeps the original as the inner exception.
		/// </summary>
		public void Save(Collection<CustomFieldEntry> customFieldEntries, int trackingNumber, int patientNumber)
		{
			var db = new SqlDatabase(ConnectionString);
			using(var dbConnection = db.CreateConnection())
			{
				dbConnection.Open();
				// Every write and delete below shares this transaction, and Commit runs only after
				// all entries have been handled.
				var dbTransaction = dbConnection.BeginTransaction();
				try
				{
					foreach(var entry in customFieldEntries)
					{
						if(entry.IsFieldBlank == false)
						{
							var findCommand = BuildCustomFindEntryCommand(db, entry, trackingNumber, patientNumber);
							// COUNT(1) comes back as an int, so the cast unboxes it directly. Zero
							// rows picks the Custom.Add procedure for the type; any other count
							// picks Custom.Update.
							var isAdding = (int)db.ExecuteScalar(findCommand) == 0;
							var command = BuildCustomEntryCommand(isAdding, db, entry, trackingNumber, patientNumber);
							db.ExecuteNonQuery(command, dbTransaction);
						}
						else
						{
							//Delete any entries from the DB with the matching Track and Patient #
							var command = db.GetStoredProcCommand("Custom.DeleteValue");
							db.AddInParameter(command, "TrackNo", DbType.Int32, trackingNumber);
							db.AddInParameter(command, "PatientNo", DbType.Int32, patientNumber);
							db.AddInParameter(command, "FieldID", DbType.Int32, entry.FieldID);
					        // Passes the enum member name, so FieldTypeEnum.Boolean is sent as
					        // "Boolean".
					        db.AddInParameter(command, "CustomType", DbType.AnsiString, entry.FieldType.ToString());
							db.ExecuteNonQuery(command, dbTransaction);
						}
					}
					dbTransaction.Commit();
				}
				catch(Exception ex)
				{
					dbTransaction.Rollback();
					throw new ApplicationException(string.Format("Error in saving custom field information for tracking number: {0} patient: {1}", trackingNumber, patientNumber), ex);
				}
				
			}
		}

		/// <summary>
		/// Builds a COUNT query against the value table for the entry's type. The table name comes
		/// from this switch's literals, while the ids are passed as parameters. Date and DateTime
		/// share one table, as they do when values are read.
		/// </summary>
		private DbCommand BuildCustomFindEntryCommand(SqlDatabase db, CustomFieldEntry entry, int trackingNumber, int patientNumber)
		{
			string tableName;
			switch(entry.FieldType)
			{
				case FieldTypeEnum.Text:
					tableName = "Custom.TextValue";
					break;
				case FieldTypeEnum.Date:
				case FieldTypeEnum.DateTime:
					tableName = "Custom.DateValue";
					break;
				case FieldTypeEnum.Boolean:
					tableName = "Custom.BoolValue";
					break;
				case FieldTypeEnum.Dropdown:
					tableName = "Custom.SelectValue";
					break;
				case FieldTypeEnum.Number:
					tableName = "Custom.NumberValue";
					break;
				default:
					throw new ArgumentOutOfRangeException();
			}
			var command = db.GetSqlStringCommand(string.Format("SELECT COUNT(1) FROM {0} WHERE FieldID=@FieldID AND TrackNo=@TrackNo AND PatientNo=@PatientNo", tableName));
			db.AddInParameter(command, "FieldID", DbType.Int32, entry.FieldID);
			db.AddInParameter(command, "TrackNo", DbType.Int32, trackingNumber);
			db.AddInParameter(command, "PatientNo", DbType.Int32, patientNumber);
			return command;
		}

		/// <summary>
		/// The procedure name is the prefix plus the value table's suffix, so adding a Text entry
		/// calls Custom.AddTextValue and updating a Number entry calls Custom.UpdateNumberValue.
		/// Only the value matching the type is sent, and the three key parameters are added after
		/// it.
		/// </summary>
		private DbCommand BuildCustomEntryCommand(bool isAdding, SqlDatabase db, CustomFieldEntry entry, int trackingNumber, int patientNumber)
		{
			var storedProcName = isAdding ? "Custom.Add" : "Custom.Update";
			DbCommand command = null;

			switch(entry.FieldType)
			{
				case FieldTypeEnum.Boolean:
					command = db.GetStoredProcCommand(storedProcName + "BoolValue");
					db.AddInParameter(command, "BoolValue", DbType.Boolean, entry.SavedBoolValue);
					break;
				case FieldTypeEnum.Date:
				case FieldTypeEnum.DateTime:
					command = db.GetStoredProcCommand(storedProcName + "DateValue");
					db.AddInParameter(command, "DateValue", DbType.DateTime, entry.SavedDateValue);
					break;
				case FieldTypeEnum.Dropdown:
					command = db.GetStoredProcCommand(storedProcName + "SelectValue");
					db.AddInParameter(command, "SelectValue", DbType.String, entry.SavedDropDownValue);
					break;
				case FieldTypeEnum.Number:
					command = db.GetStoredProcCommand(storedProcName + "NumberValue");
					db.AddInParameter(command, "NumberValue", DbType.Double, entry.SavedNumberValue);
					break;
				case FieldTypeEnum.Text:
					command = db.GetStoredProcCommand(storedProcName + "TextValue");
					db.AddInParameter(command, "TextValue", DbType.String, entry.SavedTextValue);
					break;
			}

			// The key parameters are added only when the switch chose a procedure.
			if(command != null)
			{
				db.AddInParameter(command, "FieldID", DbType.Int32, entry.FieldID);
				db.AddInParameter(command, "TrackNo", DbType.Int32, trackingNumber);
				db.AddInParameter(command, "PatientNo", DbType.Int32, patientNumber);
			}
			return command;
		}
	}
}
