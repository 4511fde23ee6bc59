/*
 * Wraps the Notes stored procedures with one method per operation. Each method builds a fresh
 * SqlDatabase from ConnectionString and a stored procedure command, then binds parameters by name.
 * It then either loads rows into a typed NotesDataSet or executes without results. Apart from the
 * connection string no state is kept between calls, so instances can be created per call, as Notes
 * does.
 */
#region

using System;
using System.Data;
using System.Data.Common;
using Microsoft.Practices.EnterpriseLibrary.Data;
using Microsoft.Practices.EnterpriseLibrary.Data.Sql;
using LandaRen.Core.Notes.DataAccess;
using LandaRen.Core.Transactions;

#endregion

namespace LandaRen.Trace.Core.Notes.DataAccess
{
    public class NotesDataAccess
    {
        //PROPERTIES==============================================================================

        public string ConnectionString { get; set; }

        //CONSTRUCTORS============================================================================
        public NotesDataAccess(string connectionString)
        {
            ConnectionString = connectionString;
        }

        //METHODS=================================================================================

        #region METHODS: PUBLIC

        public NotesDataSet.NotesDataTable Retrieve(NoteTypeEnum noteType, string userID)
        {
            Database db = new SqlDatabase(ConnectionString);
            DbCommand cmd = db.GetStoredProcCommand("Notes_Retrieve");

            // The note type enum is cast to short to match the Int16 parameter the procedure
            // receives.
            db.AddInParameter(cmd, "NoteTypeID", DbType.Int16, (short)noteType);
            // AnsiString sends the user ID as a non-Unicode string value.
            db.AddInParameter(cmd, "UserID", DbType.AnsiString, userID);

            NotesDataSet dataSet = new NotesDataSet();
            db.LoadDataSet(cmd, dataSet, dataSet.Notes.TableName);

            // Returns the table rather than the set; an empty table, not null, means no notes
            // matched.
            return dataSet.Notes;
        }

        public NotesDataSet.NotesRow Retrieve(Guid noteID)
        {
            Database db = new SqlDatabase(ConnectionString);
            DbCommand cmd = db.GetStoredProcCommand("Notes_RetrieveNote");

            db.AddInParameter(cmd, "NoteID", DbType.Guid, noteID);

            NotesDataSet dataSet = new NotesDataSet();
            db.LoadDataSet(cmd, dataSet, dataSet.Notes.TableName);

            // Unlike the list overload, a missing note yields null, so callers must check before
            // using the row.
            if (dataSet.Notes.Rows.Count == 0)
                return null;
            return dataSet.Notes[0];
        }

        public void Create(NoteTypeEnum noteType, string userID, string subject, string body)
        {
            Database db = new SqlDatabase(ConnectionString);
            DbCommand cmd = db.GetStoredProcCommand("Notes_Create");

            db.AddInParameter(cmd, "NoteTypeID", DbType.Int16, (short)noteType);
            db.AddInParameter(cmd, "UserID", DbType.AnsiString, userID);
            db.AddInParameter(cmd, "Subject", DbType.AnsiString, subject);
            db.AddInParameter(cmd, "Body", DbType.AnsiString, body);

            db.ExecuteNonQuery(cmd);
        }

        /// <summary>
        /// Sends the same fields as Create plus the NoteID that identifies which note the procedure
        /// changes.
        /// </summary>
        public void Update(Guid noteID, NoteTypeEnum noteType, string userID, string subject, string body)
        {
            Database db = new SqlDatabase(ConnectionString);
            DbCommand cmd = db.GetStoredProcCommand("Notes_Update");

            db.AddInParameter(cmd, "NoteID", DbType.Guid, noteID);
            db.AddInParameter(cmd, "NoteTypeID", DbType.Int16, (short)noteType);
            db.AddInParameter(cmd, "UserID", DbType.AnsiString, userID);
            db.AddInParameter(cmd, "Subject", DbType.AnsiString, subject);
            db.AddInParameter(cmd, "Body", DbType.AnsiString, body);

            db.ExecuteNonQuery(cmd);
        }

        /// <summary>
        /// The affected-row count from ExecuteNonQuery is not read, so an unknown NoteID raises no
        /// error in this code.
        /// </summary>
        public void Delete(Guid noteID)
        {
            Database db = new SqlDatabase(ConnectionString);
            DbCommand cmd = db.GetStoredProcCommand("Notes_Delete");

            db.AddInParameter(cmd, "NoteID", DbType.Guid, noteID);

            db.ExecuteNonQuery(cmd);
        }

        #endregion
    }
}
