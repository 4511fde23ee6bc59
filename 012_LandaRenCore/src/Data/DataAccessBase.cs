/*
 * Base class for data access objects that share one lazily created SqlConnection across all their
 * commands. The protected Execute and Fill helpers attach that connection to any command that has
 * none, open it when needed, and close it again afterwards unless the command is in a transaction.
 * The reader helpers leave it open. Save pushes one table's changes through a caller-supplied
 * insert, update and delete command inside a transaction and retries once on a deadlock. Dispose
 * closes the connection and disposes the adapter and its commands, and the static helpers convert
 * between CLR values and DBNull.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Threading;
using System.Xml;

namespace LandaRen.Core.Data
{
    
	[Obsolete]
	public abstract class DataAccessBase : IDisposable
	{
		private string _connectionstring;
		/// <summary>
		/// Created in the constructor and reused by FillDataSet, which replaces its SelectCommand
		/// on every call. Dispose sets it to null.
		/// </summary>
		private SqlDataAdapter adapter;
		/// <summary>
		/// Created on first need by Connect, EstablishConnection or BuildTransaction. Disconnect
		/// only closes it, so later calls reuse and reopen the same object.
		/// </summary>
		private SqlConnection sqlConnection;

		public string ConnectionString { get { return _connectionstring;}  set { _connectionstring = value; }}
	
		public DataAccessBase() 
		{
			adapter = new SqlDataAdapter();
		}
		/// <summary>
		/// Connection and DbConnection return the same object, and both are null until one of the
		/// lazy-creating methods has run.
		/// </summary>
		public SqlConnection Connection 
		{
			get { return sqlConnection; }
		}
        public SqlConnection DbConnection
		{
            get { return sqlConnection; }
        }

        public virtual void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
        
        public void SetConnectionString(String connectionString)
		{
			ConnectionString = connectionString;
		}
		/// <summary>
		/// Connect only creates the connection object and does not open it. The helpers open it
		/// when they run a command.
		/// </summary>
		public void Connect()
		{
			if (this.sqlConnection == null) 
			{
				this.sqlConnection = new SqlConnection(ConnectionString);
			}
		}
		public void Disconnect()
		{
			if (this.sqlConnection != null) 
			{
				this.sqlConnection.Close();
			}
		}

		/// <summary>
		/// A command that already carries a connection keeps it, so the open and close calls in the
		/// helpers act on that connection instead of the shared one.
		/// </summary>
		private void EstablishConnection(ref SqlCommand command)
		{
			if (command.Connection == null)
			{
				if (this.sqlConnection == null) 
				{
					this.sqlConnection = new SqlConnection(ConnectionString);
				}
				command.Connection = sqlConnection;
			} 
		}
        /// <summary>
        /// Opens the shared connection if it is closed and leaves it open, because the transaction
        /// needs it until Commit or Rollback.
        /// </summary>
        public SqlTransaction BuildTransaction()
        {
            if (this.sqlConnection == null)
            {
                this.sqlConnection = new SqlConnection(ConnectionString);
            }
            if (this.sqlConnection.State == ConnectionState.Closed)
            {
                this.sqlConnection.Open();
            }
            return this.sqlConnection.BeginTransaction();
        }
		/// <summary>
		/// The connection is closed after every call, even when the call throws, unless the
		/// command runs in a transaction.
		/// </summary>
		protected int ExecuteNonQuery(SqlCommand command)
		{
			EstablishConnection(ref command); 
			if (command.Connection.State != ConnectionState.Open) 
			{
				command.Connection.Open();
			}
			try 
			{
				return command.ExecuteNonQuery();
			} 
			finally 
			{
				// A command inside a transaction keeps the connection open so later commands can
				// join the same transaction.
				if (command.Transaction == null)
				{
					command.Connection.Close();
				}
			}
				
		}
		protected object ExecuteScalar(SqlCommand command)
		{
			EstablishConnection(ref command);  
			if (command.Connection.State != ConnectionState.Open) 
			{
				command.Connection.Open();
			}
			try 
			{
				return command.ExecuteScalar();
			} 
			finally 
			{
				if (command.Transaction == null)
				{
					command.Connection.Close();
				}
			}
				
		}
		/// <summary>
		/// A null dataset is replaced with a new one, which the caller gets back through ref. The
		/// connection is closed afterwards even if Fill throws, unless the command runs in a
		/// transaction.
		/// </summary>
		protected void FillDataSet(SqlCommand command, ref DataSet dataset)
		{
			EstablishConnection(ref command);  
			if (dataset == null) 
			{
				dataset = new DataSet();
			}
			// The connection is not opened here. SqlDataAdapter.Fill opens a closed connection
			// itself.
			adapter.SelectCommand = command;
			try 
			{
				adapter.Fill(dataset);
			}
			finally 
			{
				if (command.Transaction == null)
				{
					command.Connection.Close();
				}
			}
		}
		/// <summary>
		/// The connection stays open after the call. The caller must close the reader, and the
		/// connection is closed only by Disconnect or Dispose.
		/// </summary>
		protected void ExecuteReader(SqlCommand command, ref SqlDataReader reader)
		{
			EstablishConnection(ref command);  
			if (command.Connection.State != ConnectionState.Open) 
			{
				command.Connection.Open();
			}
			reader = command.ExecuteReader();
		}

        protected void ExecuteXmlReader(SqlCommand command, ref XmlReader reader)
        {
            EstablishConnection(ref command);
            if (command.Connection.State != ConnectionState.Open)
            {
                command.Connection.Open();
            }

            reader = command.ExecuteXmlReader();
        }
		/// <summary>
		/// Sets only the Transaction of whichever commands are present. The select command and each
		/// command's Connection are left as they are.
		/// </summary>
		private static void JoinTransaction(SqlDataAdapter adapter, SqlTransaction transaction)
		{
			if (adapter.InsertCommand != null)
			{
				adapter.InsertCommand.Transaction = transaction;
			}

			if (adapter.UpdateCommand != null)
			{
				adapter.UpdateCommand.Transaction = transaction;
			}

			if (adapter.DeleteCommand != null)
			{
				adapter.DeleteCommand.Transaction = transaction;
			}
		}
		/// <summary>
		/// Saves a DataSet using the insert, update and delete commands within a transaction. Returns whether or not the save was successful.
		/// </summary>
		public virtual bool Save(string tableName, DataSet dataset, SqlCommand insertCommand, SqlCommand updateCommand, SqlCommand deleteCommand)
		{
			// A null or unchanged dataset counts as a successful save and opens no transaction.
			if (dataset == null)
			{
				return true;
			}
			if (!dataset.HasChanges())
			{
				return true;
			}
			SqlDataAdapter adapter = new SqlDataAdapter();
			SqlTransaction transaction = BuildTransaction();
			// Keeping row states after Update lets the deadlock retry send the same rows again.
			// Rows are accepted only after the commit further down.
			adapter.AcceptChangesDuringUpdate = false;

			adapter.InsertCommand = insertCommand;
			adapter.UpdateCommand = updateCommand;
			adapter.DeleteCommand = deleteCommand;

			JoinTransaction(adapter, transaction);

			try
			{
				adapter.Update(dataset.Tables[tableName]);
			}
			catch(SqlException sqlEx)
			{
				// A deadlock is retried once after 100 ms in a new transaction. A second
				// failure rolls back and rethrows.
				if (sqlEx.Message.IndexOf("was deadlocked on lock resources") > 0)
				{
					// The deadlock test matches message text, and IndexOf > 0 needs the phrase to
					// appear after the first character of the message.
					try
					{
						Thread.Sleep(100);
						transaction = BuildTransaction();
						JoinTransaction(adapter, transaction);
						adapter.Update(dataset.Tables[tableName]);
					}
					catch(Exception) // rollback
					{
						// The transaction's Connection is null once the transaction can no longer
						// be used, so Rollback is attempted only while it still has one.
						if (transaction.Connection != null)
						{
							transaction.Rollback();
						}
						throw;
					}
				}
				else
				{
					transaction.Rollback();
					throw;
				}
			}
			catch (Exception)
			{
				// Catch clauses of one try are siblings, so an exception rethrown from the
				// SqlException handler above never reaches this one.
				transaction.Rollback();
				throw;
			}

			// Rows that carry errors make the save roll back and return false instead of throwing.
			if (dataset.HasErrors)
			{
				transaction.Rollback();
				return false;
			}
			else
			{
				transaction.Commit();
				// Marking rows Unchanged only after the commit means that a rollback leaves the
				// pending changes in place for another attempt.
				dataset.Tables[tableName].AcceptChanges();
				return true;
			}

		}
		/// <summary>
		/// The disposing flag is ignored, so the finalizer runs the same cleanup. Any exception
		/// during cleanup is swallowed, so disposing never throws.
		/// </summary>
		protected void Dispose(bool disposing)
		{
			try 
			{
				if (this.sqlConnection != null)  
				{
					sqlConnection.Close();
					sqlConnection.Dispose(); // so aggressive close. 
				}
			}
			catch{}
			try 
			{
				if (this.adapter != null) 
				{
					if (adapter.SelectCommand != null) 
					{
						if (adapter.SelectCommand.Connection != null) 
						{
							adapter.SelectCommand.Connection.Dispose();  
						}
						adapter.SelectCommand.Dispose();
					}
					if (adapter.InsertCommand != null) 
					{
						if (adapter.InsertCommand.Connection != null) 
						{
							adapter.InsertCommand.Connection.Dispose();  
						}
						adapter.InsertCommand.Dispose();
					}
					if (adapter.UpdateCommand != null) 
					{
						if (adapter.UpdateCommand.Connection != null) 
						{
							adapter.UpdateCommand.Connection.Dispose();  
						}
						adapter.UpdateCommand.Dispose();
					}
					if (adapter.DeleteCommand != null) 
					{
						if (adapter.DeleteCommand.Connection != null) 
						{
							adapter.DeleteCommand.Connection.Dispose();  
						}
						adapter.DeleteCommand.Dispose();
					}
					adapter.Dispose();
					adapter = null;
				}
			}
			catch{}
		}
		~DataAccessBase()
		{
			Dispose(false);
		}

		#region Helper Methods

		/// <summary>
		/// Any value other than null, DBNull or a DateTime throws InvalidCastException at the cast.
		/// </summary>
		public static DateTime? GetNullableDate(object o)
		{
            if (o == DBNull.Value || o == null) 
				return null;
            else 
			{
				return (DateTime)o; 
            }
        }
		
        /// <summary>
        /// Turns null into an empty string and returns any other string unchanged.
        /// </summary>
        public static string DBSafe2(string s)
        {
            if (string.IsNullOrEmpty(s))
            {
                return string.Empty;
            }
            return s; 
        }

        /// <summary>
        /// Doubles each single quote, so it's becomes it''s, which is how a quote is written inside
        /// a SQL string literal.
        /// </summary>
        public static string DBSafe3(string s)
        {
            if (string.IsNullOrEmpty(s))
            {
                return string.Empty;
            }
            return s.Replace("'", "''");
        }

		/// <summary>
		/// Changes the dataset in place and returns the same instance. Only added or modified rows
		/// and only nullable columns holding a value pass through DBSafe(object), so strings get
		/// trimmed and empty ones become DBNull.
		/// </summary>
		public static DataSet DBSafe(DataSet ds)
		{
			foreach (DataTable t in ds.Tables)
			{
				foreach (DataRow r in t.Rows)
				{
					if (r.RowState == DataRowState.Added || r.RowState == DataRowState.Modified)
					{
						foreach (DataColumn c in t.Columns)
						{
							if (c.AllowDBNull && r[c.ColumnName] != DBNull.Value)
							{
								r[c.ColumnName] = DBSafe(r[c.ColumnName]);
							}
						}
					}
				}
			}
			return ds;
		}

        public static object GetDbSafe(object o)
        {
            if (o == DBNull.Value)
                return null;
            return o;
        }

        /// <summary>
        /// DBNull gives the default value, and any other value must be a boxed DateTime for the
        /// cast to succeed.
        /// </summary>
        public static DateTime GetDbSafe(object o, DateTime defaultValue)
        {
            if (o == DBNull.Value)
                return defaultValue;
            return (DateTime)o;
        }

        public static string GetDbSafe(object o, string defaultValue)
        {
            if (o == DBNull.Value)
                return defaultValue;
            return (string)o;
        }

        /// <summary>
        /// Trimming happens after the emptiness check, so "  ab " becomes "ab", but "   " becomes
        /// an empty string rather than DBNull.
        /// </summary>
        public static object DBSafe(string s)
        {
            if (string.IsNullOrEmpty(s))
            {
                return DBNull.Value;
            }
            else
            {
                return s.Trim();
            }
        }
        /// <summary>
        /// A whitespace character such as a space or a tab becomes DBNull, and every other
        /// character is returned as it is.
        /// </summary>
        public static object DBSafe(char c)
        {
            if (c.ToString().Trim() == "")
            {
                return DBNull.Value;
            }
            else
            {
                return c;
            }
        }
        /// <summary>
        /// Zero ticks is default(DateTime), which is treated as "no value" and stored as DBNull.
        /// </summary>
        public static object DBSafe(DateTime d)
        {
            if (d.Ticks == 0)
            {
                return DBNull.Value;
            }
            else
            {
                return d;
            }
        }
		/// <summary>
		/// Picks a conversion by the runtime type of the value. Null becomes DBNull, strings,
		/// chars, DateTimes and Guids go through the matching DBSafe rule, and any other type is
		/// returned unchanged.
		/// </summary>
		public static object DBSafe (object o)
		{
			if (o == null)
			{
				return DBNull.Value;
			}
			// boo nullable types.
			if (o.GetType() == typeof(int?))
				return ((int?)o).Value;
			if (o.GetType() == typeof(int))
				return (int)o;
			if (o.GetType() == typeof(string))
			{
                if (string.IsNullOrEmpty((string)o))
                    return DBNull.Value;
				else
					return DBSafe((string)o);
			}
			if (o.GetType() == typeof(char))
			{
				return DBSafe((char)o);
			}
			if (o.GetType() == typeof(DateTime))
            {
                if (((DateTime)o).Ticks == 0)
                    return DBNull.Value;
                else
                    return (DateTime)o;
            }
            if (o.GetType() == typeof(Guid))
            {
                return DBSafe((Guid)o);
            }
			return o;
		}
		/// <summary>
		/// Guid.Empty becomes DBNull, and every other Guid is returned as it is.
		/// </summary>
		public static object DBSafe (Guid g)
		{
			if (g == Guid.Empty)
			{
				return DBNull.Value;
			}
			return g;
		}
		
		#endregion
	}
}
