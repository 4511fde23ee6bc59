/*
 * Authenticates users and answers account queries by sending each request to a UserDataAccess
 * built on the right connection string. The static login helpers turn what was typed (an integer
 * ID, an e-mail address or a domain login) into a user ID. For a domain login they bind to Active
 * Directory over LDAP before mapping the login to an ID; otherwise they check stored credentials.
 * PerformLogin chains these steps and reports the outcome as a UserLoginResult, asking the user's
 * first 8.0+ server whether stored credentials are allowed at all. Instance members query the
 * databases of a Server given at construction, and HasAccess fills UserID as a side effect.
 */
using System;
using System.Collections.Generic;
using System.Configuration;
using System.DirectoryServices;
using System.Net.Mail;
using LandaRen.Core.Email;
using LandaRen.Core.Servers;
using LandaRen.Core.Users.DataAccess;
using LandaRen.Core.Utilities;
using System.Data;

namespace LandaRen.Core.Users
{
    [Serializable]
    public class User
    {
        /// <summary>
        /// Instance lookups read connection strings from CurrentServer, so the server must be set
        /// before they run; a null server makes them throw a NullReferenceException on first
        /// access.
        /// </summary>
        public User(Server server)
        {
            CurrentServer = server;
        }

        public Server CurrentServer { get; set; }

        /// <summary>
        /// Overwritten by each HasAccess call with the session lookup result, even when that lookup
        /// finds nothing.
        /// </summary>
        public string UserID { get; set; }

        /// <summary>
        /// Returns whether the login is valid and reports, through userIDCorrected, the ID the
        /// login resolved to. An integer ID such as 12345 skips every lookup and is checked as
        /// typed against stored credentials. Any other text is first looked up as an e-mail
        /// address. If that finds nothing and AD login is enabled, the result rests only on the
        /// directory bind and the domain mapping, with no stored-password check.
        /// </summary>
        public static bool LoginCredentialsCorrect(string connectionString, string userID, string password, bool isADLoginEnabled, string domainName, out string userIDCorrected)
        {
            string RhaID = string.Empty;

            var dal = new UserDataAccess(connectionString);

            userIDCorrected = userID;

            //Ensure the user is not an integer
            int id = StringExtensions.ToInt(userID, -1);
            // Because -1 is the fallback value, the text "-1" also takes the non-integer path.
            if(id == -1) // Only a non-integer user ID may be an e-mail address or a domain login
            {
                RhaID = dal.GetUserRhaFromEmail(userID);
                if (String.IsNullOrEmpty(RhaID) & isADLoginEnabled)
                {
                    //Where the login and pass is correct, attempt to fetch the UserID

                    RhaID = UserIDFromADLogin(connectionString, userID, password, domainName);
                    // userIDCorrected becomes the mapped ID, or the empty result when the bind or
                    // the mapping fails.
                    userIDCorrected = RhaID;
                    if (!String.IsNullOrEmpty(RhaID))
                        return true; //Valid email login, AD login confirmed and userID recovered
                    return false; //Invalid email login
                }
                // Execution only reaches here when the e-mail lookup found an ID or AD login is
                // off, so this branch is always taken. With AD off and no e-mail match, the stored
                // check below runs against the empty lookup result rather than the typed text.
                if (id == -1 && (!isADLoginEnabled || !String.IsNullOrEmpty(RhaID))) //Map the e-mail login to the userID
                {
                    //Allow login with email as normal username
                    userID = RhaID;
                    userIDCorrected = userID;
                }
                userIDCorrected = RhaID;
            }

            // For an e-mail login, userID now holds the mapped ID, so the stored check is made
            // against the account and not the address.
            return dal.LoginCredentialsCorrect(userID, password);
        }

        
        /// <summary>
        /// Check to see if <paramref name="userID"/> and <paramref name="password"/> correspond to a user that may use Active Directory to login.
        /// </summary>
        /// <returns>The trace UserID of that AD login, or an empty string when the login is not valid.</returns>
        public static string UserIDFromADLogin(string connectionString, string userID, string password, string domainName)
        {
            // Only a successful bind leads to the database lookup, and the login name itself is
            // the key for the mapping.
            if (IsValidActiveDirectoryLogin(userID, password, domainName))
            {
                //Get the user trace ID from username
                var dal = new UserDataAccess(connectionString);
                return dal.GetUserFromDomain(userID);
            }
            return string.Empty;
        }
    
        /// <summary>
        /// Check to see if <see cref="username"/> and <see cref="password"/> correspond to a user that may use Active Directory to login.
        /// </summary>
        /// <returns>Returns <see cref="true"/> if the account is verified , returns <see cref="false"/> if the account is not..</returns>
        public static bool IsValidActiveDirectoryLogin(string userID, string password, string domainName)
        {
            // An empty or null password is refused before any directory call is made.
            if (String.IsNullOrEmpty(password))
                return false;
            // Creating the entry does not contact the directory; the bind with the supplied name
            // and password happens when RefreshCache loads properties.
            using(DirectoryEntry entry = new DirectoryEntry("LDAP://" + domainName, userID, password))
            {
                try
                {
                    //Check to see if the accounts exists by calling refreshcache
                    entry.RefreshCache();
                    return true;
                }
                catch
                {
                    // Every failure (wrong password, unknown account, unreachable domain) gives
                    // false, so callers cannot tell these cases apart.
                    return false;
                }
            }
        }

        /// <summary>
        /// Returns the lookup result unchanged; PerformLogin treats it as no match only when it is
        /// null.
        /// </summary>
        public static string UserIDFromEmail(string connectionString, string userID)
        {
            var dal = new UserDataAccess(connectionString);
            return dal.GetUserRhaFromEmail(userID);            
        }

        public static bool LoginCredentialsCorrect(string connectionString, Int32 serverID, string userID, string password)
        {
            var dal = new UserDataAccess(connectionString);
            return dal.LoginCredentialsCorrect(serverID, userID, password);
        }

        /// <summary>
        /// Checks stored credentials only, with no e-mail mapping or directory fallback;
        /// PerformLogin calls this after resolving the ID itself.
        /// </summary>
        public static bool LoginCredentialsCorrect(string connectionString, string userID, string password)
        {
            var dal = new UserDataAccess(connectionString);
            return dal.LoginCredentialsCorrect(userID, password);
        }

        /// <summary>
        /// Resolves an authentication code to an internal ID in the VCTWeb database and hands it
        /// back through the ref parameter. It returns false on an empty result or on any exception.
        /// If the lookup throws, the assignment never happened, so the log entry carries the value
        /// the caller passed in.
        /// </summary>
        [Obsolete]
        protected bool CheckAuthentication(string authenticationCode, ref string internalRHAID)
        {
            var dal = new UserDataAccess(CurrentServer.VCTWebDb);

            try
            {
                internalRHAID = dal.GetRhaIDByAuthenticationCode(authenticationCode);
                if (!string.IsNullOrEmpty(internalRHAID))
                    return true;
            }
            catch (Exception x)
            {
                Log.WriteLog(internalRHAID, " ", "CheckAuthentication", x, CurrentServer.VCTWebDb);
            }
            return false;
        }

        /// <summary>
        /// Reads from the VCTWeb database, while the hospital and user-name lookups below use the
        /// Voicert database.
        /// </summary>
        public DataSet GetAllUsers()
        {
            var dal = new UserDataAccess(CurrentServer.VCTWebDb);
            return dal.GetAllUsers();
        }

        public DataTable GetAllHospitalUsers()
        {
            var dal = new UserDataAccess(CurrentServer.VoicertDb);
            return dal.GetAllHospitalUsers();
        }

        public DataTable GetUsersFromSameHospital(string userID)
        {
            var dal = new UserDataAccess(CurrentServer.VoicertDb);
            return dal.GetUsersFromSameHospital(userID);
        }

        /// <summary>
        /// Grants access when the session ID maps to a user in either database, and stores that ID
        /// in UserID.
        /// </summary>
        public bool HasAccess(Guid sessionID)
        {
            //check the webusr login table and if that passes
            return AuthenticateUserAccount(sessionID);
        }

        private bool AuthenticateUserAccount(Guid sessionID)
        {
            bool authentic = false;
            var dal = new UserDataAccess(CurrentServer.VCTWebDb);
            UserID = dal.GetUserIDFromSession(sessionID);
            // A session not found in the VCTWeb database is looked up again through the server's
            // initial connection string, and the second result replaces the first.
            if (String.IsNullOrEmpty(UserID))
            {
                dal = new UserDataAccess(CurrentServer.InitialConnectionString);
                UserID = dal.GetUserIDFromSession(sessionID);
            }
            if (!String.IsNullOrEmpty(UserID))
                authentic = true;
            return authentic;
        }

        public static string GetUserFromDomain(string connectionString, string domainName)
        {
            var dal = new UserDataAccess(connectionString);
            return dal.GetUserFromDomain(domainName);
        }

        public static string GetDomainFromUserID(string connectionString, string userID)
        {
            var dal = new UserDataAccess(connectionString);
            return dal.GetDomainFromUserID(userID);
        }

        public static bool IsEmailAddressPresent(string connectionString, string userID)
        {
            var dal = new UserDataAccess(connectionString);
            return dal.IsEmailAddressPresent(userID);
        }

        /// <summary>
        /// Resets a user's pass phrase: it reads the address from the Voicert database, e-mails a
        /// newly generated phrase, then stores that phrase through the VCTWeb database. Sending
        /// comes first, so if the address is missing or malformed, or the send throws, the
        /// exception propagates and the stored phrase stays unchanged.
        /// </summary>
        public static void SendEmail(string connectionStringVoicert, string connectionStringVctWeb, string userID, string emailServer)
        {
            // True exactly when emailServer contains non-whitespace text; the value is passed to
            // Email as its authentication flag.
            bool smtpAuthentication = !String.IsNullOrWhiteSpace(emailServer);
            var dal = new UserDataAccess(connectionStringVoicert);
            string emailAddress = dal.GetEmailAddress(userID);

            Email.Email email = new Email.Email(emailServer, smtpAuthentication);
            email.AddRecipient(new MailAddress(emailAddress));
            // The sender comes from the EMAIL_PASSWORD_RESET_FROM_ADDR app setting; if that
            // setting is absent, MailAddress throws before anything is sent.
            email.SetSender(new MailAddress(ConfigurationManager.AppSettings["EMAIL_PASSWORD_RESET_FROM_ADDR"]));

            var pg = new PasswordGenerator()
            {
                Maximum = 30,
                Minimum = 15,
                ConsecutiveCharacters = true,
                ExcludeSymbols = true,
                RepeatCharacters = true
            };
            // The same generated value is both mailed and stored, so it must not be regenerated
            // between those two steps.
            var newPassword = pg.Generate();

            var message = "You have requested a reset of your Trace pass phrase. The new pass phrase is below. You will\r\n"
                             + "be required to change your pass phrase the next time you login.\r\n\r\nNew Pass Phrase: " + newPassword;

            var mailMessage = email.GetMailMessage(message, "Trace Pass Phrase Reset", false);

            // The message is sent synchronously, so the stored phrase changes only after sending
            // has returned without error.
            email.SendSync(mailMessage);

            var dalWeb = new UserDataAccess(connectionStringVctWeb);
            dalWeb.SetUserPassword(userID, newPassword);
        }

        public string GetUserName(string userID)
        {
            var dal = new UserDataAccess(CurrentServer.VoicertDb);
            return dal.GetUserName(userID);
        }

        /// <summary>
        /// Tries each domain in list order, and the first one that accepts the AD login and maps it
        /// to an ID wins. If some domain accepted the login but none mapped it, the result is
        /// UnmappedDomainAccount even when stored credentials would match. Stored credentials are
        /// tried only when no domain accepted the login, or when the list is null or empty.
        /// </summary>
        public static UserLoginResult PerformLogin(string connectionString, string username, string password, List<string> domains)
        {
            string userID = null;
            bool domainValid = false;

            if(domains != null && domains.Count > 0)
            {
                foreach (string domain in domains)
                {
                    if(IsValidActiveDirectoryLogin(username, password, domain))
                    {
                        // Set as soon as any bind succeeds, so a later mapping failure still
                        // blocks the stored-credential path.
                        domainValid = true;

                        userID = UserIDFromADLogin(connectionString, username, password, domain);
                        if (String.IsNullOrEmpty(userID) == false)
                        {
                            // We don't know if the server associated with the user's account will allow TRACE credentials

                            return new UserLoginResult()
                            {
                                Success = true,
                                UserID = userID,
                                ErrorCode = UserLoginErrorCodes.NoError
                            };
                        }
                    }
                }
            }

            if(domainValid == true)
            {
                // This method handles the domain authenticated but not associated account
                return new UserLoginResult()
                {
                    Success = false,
                    UserID = null,
                    ErrorCode = UserLoginErrorCodes.UnmappedDomainAccount
                };
            }
            else
            {
                // Only a null e-mail lookup falls back to the typed name; an empty string would be
                // used as the ID as is.
                userID = UserIDFromEmail(connectionString, username) ?? username; //if email exists -> returns rha id, else returns username

                // If the TRACE credentials are correct we will check if the server associated with the account allows them
                if (LoginCredentialsCorrect(connectionString, userID, password))
                {
                    // When the user has no 8.0+ server, the LDAP requirement is never checked and
                    // valid stored credentials succeed.
                    int? serverID = GetServerIDForUser(connectionString, userID);
                    if (serverID != null)
                    {
                        var server = new Server(serverID.Value, connectionString);

                        string userName, siteName, workgroup;
                        var dal = new UserDataAccess(server.VoicertDb);
                        // The user's name, site and workgroup scope the permission lookup below.
                        dal.GetUserBasicAccountInfo(userID, out userName, out siteName, out workgroup);

                        string config = "VCT-RequireLDAPAuthentication";

                        string value = dal.GetUserPermission(config, userName, siteName, workgroup, userID);

                        bool result;

                        // Boolean.TryParse accepts only true or false, in any letter case. "True"
                        // rejects stored credentials with TraceCredentialsNotAllowed, while
                        // "false", "1" or a missing value lets the login succeed.
                        if (String.IsNullOrEmpty(value) == false
                            && Boolean.TryParse(value, out result))
                        {
                            if (result == true)
                            {
                                return new UserLoginResult()
                                {
                                    Success = false,
                                    UserID = null,
                                    ErrorCode = UserLoginErrorCodes.TraceCredentialsNotAllowed
                                };
                            }
                        }
                    }

                    return new UserLoginResult()
                    {
                        Success = true,
                        UserID = userID,
                        ErrorCode = UserLoginErrorCodes.NoError
                    };
                }

                return new UserLoginResult()
                {
                    Success = false,
                    UserID = null,
                    ErrorCode = UserLoginErrorCodes.InvalidCredentials
                };
            }
        }

        /// <summary>
        /// Gets the serverID for the first 8.0+ server where the user has an account.
        /// </summary>
        /// <param name="connectionString">database server connection string.</param>
        /// <param name="userId">user ID</param>
        private static int? GetServerIDForUser(string connectionString, string userId)
        {
            // Returns the first qualifying server in the order GetUserAccessibleServers yields
            // them. For example, servers at 7.5 then 8.1 give the ID of the 8.1 server, and
            // servers all below 8.0 give null.
            foreach (Server server in Server.GetUserAccessibleServers(userId, connectionString))
            {
                // Only 8.0+ servers are of interest
                if ((server.ReleasePointVal >= 8.0d))
                {
                    return server.ServerID;
                }
            }

            return null;
        }
    }

    /// <summary>
    /// Outcome of PerformLogin. In the shown paths UserID is set only when Success is true, paired
    /// with NoError; each failure carries a null UserID and its own error code.
    /// </summary>
    public class UserLoginResult
    {
        public bool Success { get; set; }
        public string UserID { get; set; }
        public UserLoginErrorCodes ErrorCode { get; set; }
    }
}
