/*
 * Ensures a user or security group has a permission row for a tracking number, inserting one only
 * when a count query finds none, so repeated calls add no duplicates. Both methods run inline
 * parameterised SQL through a fresh SqlDatabase. The application type decides which tables are
 * touched: ordinary transactions use VCRHA or VCSecGroup, while automated calls use InfoSecurity
 * for users and nothing for groups.
 */
#region

using System.Data;
using System.Data.Common;
using Microsoft.Practices.EnterpriseLibrary.Data;
using Microsoft.Practices.EnterpriseLibrary.Data.Sql;
using LandaRen.Core;

#endregion

namespace LandaRen.Trace.Core.Permissions.DataAccess
{
    public class PermissionDataAccess
    {
        //PROPERTIES==============================================================================

        public string ConnectionString { get; set; }

        //CONSTRUCTORS============================================================================
        public PermissionDataAccess(string connectionString)
        {
            ConnectionString = connectionString;
        }

        //METHODS=================================================================================

        #region METHODS: PUBLIC

        public void EnsurePermissionUser(string userID, int trackingNumber, ApplicationEnum appID, int serverID)
        {
            var db = new SqlDatabase(ConnectionString);

            string sqlCommand;

            if (appID != ApplicationEnum.AutomatedCall)
            {
                // Links the user directly to the tracking number in VCRHA with an empty
                // association type.
                sqlCommand = @"
declare @RhaCount int
set @RhaCount = (select count('item') from vcrha where trackno=@TrackingNumber and rha_id = @UserID)

IF @RhaCount = 0
	BEGIN
		INSERT INTO VCRHA ([TrackNo], [RHA_ID], [AssocType]) VALUES (@TrackingNumber, @UserID, '')
	END";
            }
            else
            {
                // Checks for an 'A' transaction on this tracking number whose account is already
                // covered by an InfoSecurity grant for the user, where each matched column may
                // also hold the literal '!ALL'. When none exists, a DEM, CLN and RPL grant is
                // added for the user's own account, looked up in ACAcctPin.
                sqlCommand = @"
declare @AutomatedCallCount int
set @AutomatedCallCount = (
select count('item') 
	FROM VoiCert.dbo.VCTCommonSearch AS CS
		JOIN VServer.dbo.Voicert AS VSV
			ON CS.TrackNo = VSV.TrackNo
		JOIN VoiCert.dbo.ACAcctPin AS A
			ON VSV.DemAcctNo = A.ACAcctNo
				AND VSV.DemPinNo = A.ACPinNo
WHERE (CS.TrackNo = @TrackingNumber)
		AND VSV.TranType = 'A'
		AND EXISTS
			(SELECT RHA_Acct FROM dbo.InfoSecurity
				WHERE RHA_Acct = (SELECT ACAcctNo FROM ACAcctPin WHERE RHA_ID = @UserID)
					AND RHA_ID IN (@UserID, '!ALL')
					AND InfoAcct IN (VSV.DemAcctNo, '!ALL')
					AND InfoRHA_ID IN (A.RHA_ID, '!ALL')
					AND (InfoType LIKE '%DEM%' OR InfoType LIKE '%CLN%' OR InfoType LIKE '%RPL%')
			)
)

IF @AutomatedCallCount = 0
	BEGIN
		INSERT INTO [Voicert].[dbo].[InfoSecurity]
           ([ServerID]
           ,[RHA_Acct]
           ,[RHA_ID]
           ,[InfoAcct]
           ,[InfoRHA_ID]
           ,[InfoType])
     VALUES
           (@ServerID
           ,(SELECT ACAcctNo FROM ACAcctPin WHERE RHA_ID = @UserID)
           ,@UserID
           ,(SELECT ACAcctNo FROM ACAcctPin WHERE RHA_ID = @UserID)
           ,@UserID
           ,'DEM,CLN,RPL')
	END";
            }

            DbCommand cmd = db.GetSqlStringCommand(sqlCommand);

            db.AddInParameter(cmd, "UserID", DbType.AnsiString, userID);
            db.AddInParameter(cmd, "TrackingNumber", DbType.Int32, trackingNumber);
            // ServerID is bound in both branches, though only the automated-call SQL reads it.
            db.AddInParameter(cmd, "ServerID", DbType.Int32, serverID);

            db.ExecuteNonQuery(cmd);
        }

        public void EnsurePermissionGroup(string secGroupID, int trackingNumber, ApplicationEnum appID)
        {
            var db = new SqlDatabase(ConnectionString);

            string sqlCommand;

            if (appID != ApplicationEnum.AutomatedCall)
            {
                // secgroupid in (@SecGroupID) compares against the single parameter value, so a
                // comma-separated secGroupID is matched as one whole string.
                sqlCommand = @"
declare @SecGroupCount int
set @SecGroupCount = (select count('item') from vcsecgroup where secgroupid in (@SecGroupID) and trackno=@TrackingNumber)

IF @SecGroupCount = 0
	BEGIN
		INSERT INTO [Voicert].[dbo].[VCSecGroup] ([TrackNo], [SecGroupID]) VALUES (@TrackingNumber, @SecGroupID)
	END
";
            }
            else
            {
                // Automated calls need no command, so nothing is built or executed.
                sqlCommand = "";
                return;
            }

            DbCommand cmd = db.GetSqlStringCommand(sqlCommand);

            db.AddInParameter(cmd, "SecGroupID", DbType.AnsiString, secGroupID);
            db.AddInParameter(cmd, "TrackingNumber", DbType.Int32, trackingNumber);

            // Only a non-empty command is sent to the database.
            if (!string.IsNullOrEmpty(sqlCommand))
                db.ExecuteNonQuery(cmd);
        }

        #endregion
    }
}
