/*
 * Holds one fax-interface account's credentials and flags, and moves them to and from storage
 * through FaxInterfaceAccountsDataAccess. Every lookup builds its results with the shared
 * PopulateAccount helper, so a row that fails to convert becomes null: list methods drop it, and
 * single lookups return it. SaveAccount writes the current property values back. InvalidateAccount
 * and ValidateAccount change only the invalid flag for an account ID. Errors in saving and in row
 * conversion are logged and turned into false or null instead of being thrown.
 */
#region Using Directives

using System;
using System.Collections.Generic;
using System.Diagnostics;
using LandaRen.Core.Exceptions;
using LandaRen.Core.Fax.DataAccess;
using LandaRen.Core.Utilities;

#endregion Using Directives

namespace LandaRen.Core.Fax
{
             public class FaxInterfaceAccount
        {

                 public FaxInterfaceAccount()
                {
                        // AccountID starts at 0, and SaveAccount passes it to the data layer
                        // unchanged, so an account that was never loaded reaches storage with ID
                        // 0.
                        AccountID = 0;
                }

                 public int AccountID { get; set; }

                 public string FaxInterfaceUserID { get; set; }

                 public string FaxInterfacePassword { get; set; }

                 public string TeamID { get; set; }

                 public string DNIS { get; set; }

                 public bool IsDefaultSendAccount { get; set; }

                 public bool IsActive { get; set; }

                 /// <summary>
                 /// SaveAccount does not send this flag; it changes in storage only through
                 /// InvalidateAccount and ValidateAccount.
                 /// </summary>
                 public bool IsInvalid { get; set; }

                 public FaxInterfaceTypes FaxInterfaceID { get; set; }

                 public Boolean SaveAccount(string connectionString)
                {
                        try
                        {
                                // The password is not checked, so an account with a null or empty
                                // password can still be saved. A missing user ID, team or DNIS
                                // returns false without touching storage.
                                if (string.IsNullOrEmpty(FaxInterfaceUserID) || string.IsNullOrEmpty(TeamID) || string.IsNullOrEmpty(DNIS))
                                {
                                        return false;
                                }
                                FaxInterfaceAccountsDataAccess.SaveAccount(AccountID, FaxInterfaceUserID, FaxInterfacePassword, TeamID, DNIS, IsActive, IsDefaultSendAccount, FaxInterfaceID, connectionString);
                                return true;
                        }
                        catch (Exception ex)
                        {
                                // Any data-layer exception is logged and reported as false, so a
                                // caller sees the same result for a failed check and a failed
                                // write.
                                Log.LogEvent("FaxInterfaceAccount.SaveAccount", ExceptionHelper.ExceptionAsText(ex), "General", 1, 500, TraceEventType.Error);
                                return false;
                        }
                }

                 public static List<FaxInterfaceAccount> GetAllAccounts(FaxInterfaceTypes faxInterfaceId, string connectionString)
                {
                        var accounts = new List<FaxInterfaceAccount>();
                        // Exceptions thrown by the data-access query itself are not caught here
                        // and reach the caller.
                        foreach (FaxDataSet.FaxInterfaceAccountsRow row in FaxInterfaceAccountsDataAccess.GetAllAccounts(faxInterfaceId, connectionString))
                        {
                                var account = PopulateAccount(row);
                                // Rows that PopulateAccount cannot convert are skipped. The list
                                // can therefore be shorter than the row count, and it is empty,
                                // not null, when nothing matches.
                                if (account != null)
                                {
                                        accounts.Add(account);
                                }
                        }

                        return accounts;
                }

                 public static List<FaxInterfaceAccount> GetActiveAccounts(FaxInterfaceTypes faxInterfaceId, string connectionString)
                {
                        var accounts = new List<FaxInterfaceAccount>();
                        // Same filtering as GetAllAccounts, applied to the rows that
                        // GetActiveAccounts returns.
                        foreach (FaxDataSet.FaxInterfaceAccountsRow row in FaxInterfaceAccountsDataAccess.GetActiveAccounts(faxInterfaceId, connectionString))
                        {
                                var account = PopulateAccount(row);
                                if (account != null)
                                {
                                        accounts.Add(account);
                                }
                        }

                        return accounts;
                }

                 public static FaxInterfaceAccount GetAccountByTeam(string teamID, FaxInterfaceTypes faxInterfaceId, string connectionString)
                {
                        // Returns null when the data layer yields no row or the row fails to
                        // convert.
                        return PopulateAccount(FaxInterfaceAccountsDataAccess.GetAccountByTeam(teamID, faxInterfaceId, connectionString));
                }

                 public static FaxInterfaceAccount GetDefaultSendingAccount(FaxInterfaceTypes faxInterfaceId, string connectionString)
                {
                        return PopulateAccount(FaxInterfaceAccountsDataAccess.GetDefaultSendingAccount(faxInterfaceId, connectionString));
                }

                 public static void InvalidateAccount(int accountID, string connectionString)
                {
                        // true marks the account invalid; ValidateAccount makes the same call with
                        // false to clear it.
                        FaxInterfaceAccountsDataAccess.UpdateAccountInvalidStatus(accountID, true, connectionString);
                }

                 public static void ValidateAccount(int accountID, string connectionString)
                {
                        FaxInterfaceAccountsDataAccess.UpdateAccountInvalidStatus(accountID, false, connectionString);
                }

                private static FaxInterfaceAccount PopulateAccount(FaxDataSet.FaxInterfaceAccountsRow row)
                {
                        if (row == null)
                        {
                                return null;
                        }
                        try
                        {
                                // In a typed DataSet row, reading a column that holds a database
                                // null throws, and the catch below turns that into a logged null.
                                // The cast to FaxInterfaceTypes does not check that the stored
                                // number is a defined member.
                                return new FaxInterfaceAccount
                                {
                                        AccountID = row.AccountID,
                                        DNIS = row.DNIS,
                                        IsActive = row.IsActive,
                                        IsDefaultSendAccount = row.IsDefaultSendingAccount,
                                        IsInvalid = row.IsInvalid,
                                        FaxInterfacePassword = row.FaxInterfacePassword,
                                        FaxInterfaceUserID = row.FaxInterfaceUserID,
                                        TeamID = row.TeamID,
                                        FaxInterfaceID = (FaxInterfaceTypes)row.FaxInterfaceID
                                };
                        }
                        catch (Exception ex)
                        {
                                Log.LogEvent("FaxInterfaceAccount.PopulateAccount", ExceptionHelper.ExceptionAsText(ex), "General", 1, 500, TraceEventType.Error);
                                return null;
                        }
                }
        }
}
