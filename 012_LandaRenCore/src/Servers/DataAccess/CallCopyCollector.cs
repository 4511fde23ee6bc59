/*
 * Defines the collector record and a class that moves it between objects and the
 * CallCopyCollectors table through Dapper, opening a new SQL connection for each call. Reads
 * decrypt the stored password inside SQL with DecryptByPassPhrase, and writes encrypt it with
 * EncryptByPassPhrase using the same passphrase literal. The phrase must therefore match in the
 * read and write queries, or reads return an empty password. Dapper maps result columns to
 * properties by name, so query aliases such as SQLPassword must match the property names.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Dapper;
using System.Data.SqlClient;

namespace LandaRen.Core.Servers.DataAccess
{
	public class CallCopyCollector
	{
		public int CollectorID
		{
			get;
			set;
		}

		public string ServerName
		{
			get;
			set;
		}

		public string IPAddress
		{
			get;
			set;
		}

		public int SQLPort
		{
			get;
			set;
		}

		public string SQLInstance
		{
			get;
			set;
		}

		public string SQLUserID
		{
			get;
			set;
		}

		/// <summary>
		/// After a read this holds plaintext. An empty string means the stored value was NULL or
		/// could not be decrypted.
		/// </summary>
		public string SQLPassword
		{
			get;
			set;
		}
	}

	internal class CallCopyCollectorDataAccess
	{
		public string ConnectionString
		{
			get;
			set;
		}

		public CallCopyCollectorDataAccess( string connectionString )
		{
			this.ConnectionString = connectionString;
		}

		/// <summary>
		/// Returns true when a user table (type U) named dbo.CallCopyCollectors exists in the
		/// connected database. COUNT always yields exactly one row, so the value compared is 0 or
		/// 1.
		/// </summary>
		public bool DoesCallCopyCollectorsExistOnVoicert()
		{
			using( SqlConnection con = new SqlConnection( ConnectionString ) )
			{
				con.Open();

				string query = @"SELECT count(1) FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[CallCopyCollectors]') AND type in (N'U');";

				return con.Query<int>( query ).FirstOrDefault() > 0;
			}
		}

		/// <summary>
		/// Runs the same check for dbo.Recordings. It confirms that the connection and the table
		/// work, not that the table has any rows.
		/// </summary>
		public bool DoesConnectionToRecordingsTableWork()
		{
			using( SqlConnection con = new SqlConnection( ConnectionString ) )
			{
				con.Open();

				string query = @"SELECT count(1) FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[Recordings]') AND type in (N'U');";

				return con.Query<int>( query ).FirstOrDefault() > 0;
			}
		}

		public void DeleteCollector( int collectorID )
		{
			using( SqlConnection con = new SqlConnection( this.ConnectionString ) )
			{
				string query = @"DELETE FROM
							CallCopyCollectors						
						WHERE
							CollectorID = @CollectorID;";
				con.Open();
				con.Execute( query, new { CollectorID = collectorID } );
			}
		}

		public List<CallCopyCollector> GetCollectors()
		{
			using( SqlConnection con = new SqlConnection( this.ConnectionString ) )
			{
				con.Open();

				string query = @"SELECT  CollectorID
								,ServerName
								,IPAddress
								,SQLPort
								,SQLInstance
								,SQLUserID
								,ISNULL(CONVERT(VARCHAR(8000),DecryptByPassPhrase('PASSPHRASE_PLACEHOLDER',[SQLPassword])),'') as SQLPassword      
							FROM CallCopyCollectors";

				// ISNULL turns a NULL decryption result into '', so SQLPassword is never null
				// after a read.
				return con.Query<CallCopyCollector>( query ).ToList();
			}
		}

		public CallCopyCollector GetCollector( int collectorID )
		{
			using( SqlConnection con = new SqlConnection( this.ConnectionString ) )
			{
				con.Open();

				string query = @"SELECT  CollectorID
								,ServerName
								,IPAddress
								,SQLPort
								,SQLInstance
								,SQLUserID
								,ISNULL(CONVERT(VARCHAR(8000),DecryptByPassPhrase('PASSPHRASE_PLACEHOLDER',[SQLPassword])),'') as SQLPassword      
							FROM 
								CallCopyCollectors
							WHERE
								CollectorID = @CollectorID";

				// Returns null when no row has the given ID.
				return con.Query<CallCopyCollector>( query, new { CollectorID = collectorID } ).FirstOrDefault();
			}
		}

		public void UpdateCollectorInfo( CallCopyCollector collector )
		{
			using( SqlConnection con = new SqlConnection( this.ConnectionString ) )
			{
				string query = @"declare @SecretPhrase varchar(40)
						set @SecretPhrase = 'PASSPHRASE_PLACEHOLDER'

						declare @EncryptedValue varbinary(8000)
						set @EncryptedValue = EncryptByPassPhrase(@SecretPhrase,CONVERT(varchar(8000), @SQLPassword) )

						UPDATE 
							CallCopyCollectors
						SET
							ServerName = @ServerName,
							IPAddress = @IPAddress,
							SQLPort = @SQLPort,
							SQLInstance = @SQLInstance,
							SQLUserID = @SQLUserID,
							SQLPassword = @EncryptedValue
						WHERE
							CollectorID = @CollectorID;";
				con.Open();
				// SQLPassword must not be null, because Trim is called on it. The trimmed text is
				// what gets encrypted, so leading and trailing spaces are not stored. An ID with
				// no matching row updates nothing and raises no error.
				con.Execute( query, new {
					ServerName = collector.ServerName,
					IPAddress = collector.IPAddress,
					SQLPort = collector.SQLPort,
					SQLInstance = collector.SQLInstance,
					SQLUserID = collector.SQLUserID,
					CollectorID = collector.CollectorID,
					SQLPassword = collector.SQLPassword.Trim()
				} );
			}
		}

		/// <summary>
		/// The caller's CollectorID is written as given, and nothing here generates one.
		/// </summary>
		public void InsertCollector( CallCopyCollector collector )
		{
			using( SqlConnection con = new SqlConnection( this.ConnectionString ) )
			{
				string query = @"DECLARE @SecretPhrase varchar(40)
							SET @SecretPhrase = 'PASSPHRASE_PLACEHOLDER'

							DECLARE @EncryptedValue varbinary(8000)
							SET @EncryptedValue = EncryptByPassPhrase(@SecretPhrase,CONVERT(varchar(8000), @SQLPassword) )

							INSERT INTO 
								CallCopyCollectors(
									CollectorID,
									ServerName,
									IPAddress,
									SQLPort,
									SQLInstance,
									SQLUserID,
									SQLPassword)
							VALUES(
								@CollectorID,
								@ServerName,
								@IPAddress,
								@SQLPort,
								@SQLInstance,
								@SQLUserID,
								@EncryptedValue);";
				con.Open();
				// As in the update, SQLPassword is trimmed before encryption and must not be null.
				con.Execute( query, new {
					CollectorID = collector.CollectorID,
					ServerName = collector.ServerName,
					IPAddress = collector.IPAddress,
					SQLPort = collector.SQLPort,
					SQLInstance = collector.SQLInstance,
					SQLUserID = collector.SQLUserID,
					SQLPassword = collector.SQLPassword.Trim()} );
			}
		}
	}
}
