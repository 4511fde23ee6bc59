/*
 * Runs the stored procedures behind transaction event rules, their properties and queue rows
 * against SQL Server through Enterprise Library's SqlDatabase. Each method builds a fresh
 * SqlDatabase from the connection string given at construction and binds parameters by name. It
 * then either executes a non-query or loads a new TransactionEventsDataSet and returns one of its
 * tables or its first row. The only state kept between calls is the connection string, so the
 * methods can be called in any order. The static helpers on TransactionEventRule,
 * TransactionEventProperty and TransactionEventQueue wrap these calls and map rows to objects.
 */
using System.Data;
using Microsoft.Practices.EnterpriseLibrary.Data.Sql;

namespace LandaRen.Core.Transactions.DataAccess {
    public class TransactionEventsDataAccess {
        /// <summary>
        /// Set once by the constructor and read by every method. The constructor does not check it,
        /// so a bad value only matters once a SqlDatabase is built from it.
        /// </summary>
        private readonly string connectionString = string.Empty;

        public TransactionEventsDataAccess(string connectionstring) {
            connectionString = connectionstring;
        }

        /// <summary>
        /// Finds the row by TransactionEventPropertyID and overwrites its rule link and value. The
        /// object must therefore carry a key loaded from the database, because a newly built
        /// property still has the int default of 0.
        /// </summary>
        public void UpdateTransactionEventProperty(TransactionEventProperty property) {
            var db = new SqlDatabase(connectionString);
            using (var cmd = db.GetStoredProcCommand("TransactionEventProperties_UpdateByID")) {
                db.AddInParameter(cmd, "TransactionEventPropertyID", DbType.Int32, property.TransactionEventPropertyID);
                db.AddInParameter(cmd, "TransactionEventRuleID", DbType.Int32, property.TransactionEventRuleID);
                db.AddInParameter(cmd, "PropertyValue", DbType.Xml, property.PropertyValue);
                db.ExecuteNonQuery(cmd);
            }
        }

        /// <summary>
        /// Sends no ID, so the object's TransactionEventPropertyID is ignored. The key the database
        /// assigns is not read back, because the ExecuteNonQuery result is discarded; reload
        /// through GetPropertiesForRule to learn it.
        /// </summary>
        public void InsertTransactionEventProperty(TransactionEventProperty property) {
            var db = new SqlDatabase(connectionString);
            using (var cmd = db.GetStoredProcCommand("TransactionEventProperties_Insert")) {
                db.AddInParameter(cmd, "TransactionEventRuleID", DbType.Int32, property.TransactionEventRuleID);
                db.AddInParameter(cmd, "PropertyValue", DbType.AnsiString, property.PropertyValue);
                db.ExecuteNonQuery(cmd);
            }
        }

        /// <summary>
        /// The ruleID argument is bound to TransactionEventPropertyID, so this selects one property
        /// by its own key. It returns the first loaded row, or null when nothing matched.
        /// </summary>
        public TransactionEventsDataSet.TransactionEventPropertiesRow GetPropertyByID(int ruleID) {
            var db = new SqlDatabase(connectionString);
            using (var cmd = db.GetStoredProcCommand("TransactionEventProperties_RetrieveByID")) {
                var dataSource = new TransactionEventsDataSet();
                db.AddInParameter(cmd, "TransactionEventPropertyID", DbType.Int32, ruleID);
                db.LoadDataSet(cmd, dataSource, dataSource.TransactionEventProperties.TableName);
                return dataSource.TransactionEventProperties.Count > 0 ? dataSource.TransactionEventProperties[0] : null;
            }
        }

        /// <summary>
        /// Returns the typed rules table for the given rule's type fields, possibly empty but never
        /// null. The rule's own TransactionEventRuleID is not sent.
        /// </summary>
        public TransactionEventsDataSet.TransactionEventRulesDataTable GetTransactionEventRulesByTranTypeSubTranTypeEventTypeAction(TransactionEventRule rule) {
            var db = new SqlDatabase(connectionString);
            using (var cmd = db.GetStoredProcCommand("TransactionEventRules_RetrieveByTranTypeSubTranTypeEventTypeAction")) {
                var dataSource = new TransactionEventsDataSet();
                db.AddInParameter(cmd, "TranType", DbType.AnsiString, rule.TransactionType);
                // When SubTransactionType is null or empty, the SubTranType parameter is left off
                // entirely. For example, a rule with TranType set and no subtype sends only
                // TranType, EventType and Action.
                if (!string.IsNullOrEmpty(rule.SubTransactionType)) {
                    db.AddInParameter(cmd, "SubTranType", DbType.AnsiString, rule.SubTransactionType);
                }
                // EventType and EventAction are enums and go to the procedure as their Int32
                // values.
                db.AddInParameter(cmd, "EventType", DbType.Int32, rule.EventType);
                db.AddInParameter(cmd, "Action", DbType.Int32, rule.EventAction);

                db.LoadDataSet(cmd, dataSource, dataSource.TransactionEventRules.TableName);
                return dataSource.TransactionEventRules;
            }
        }

        /// <summary>
        /// Unlike the lookup above, this always sends SubTranType, even when it is empty. The
        /// rule's ID is ignored, and the new key is not read back.
        /// </summary>
        public void InsertTransactionEventRule(TransactionEventRule rule) {
            var db = new SqlDatabase(connectionString);
            using (var cmd = db.GetStoredProcCommand("TransactionEventRules_Insert")) {
                db.AddInParameter(cmd, "TranType", DbType.AnsiString, rule.TransactionType);
                db.AddInParameter(cmd, "SubTranType", DbType.AnsiString, rule.SubTransactionType);
                db.AddInParameter(cmd, "EventType", DbType.Int32, rule.EventType);
                db.AddInParameter(cmd, "Action", DbType.Int32, rule.EventAction);
                db.ExecuteNonQuery(cmd);
            }
        }

        public void DeleteTransactionEventRule(int ruleID) {
            var db = new SqlDatabase(connectionString);
            using (var cmd = db.GetStoredProcCommand("TransactionEventRules_DeleteByID")) {
                db.AddInParameter(cmd, "TransactionEventRuleID", DbType.Int32, ruleID);

                db.ExecuteNonQuery(cmd);
            }
        }

        public void DeleteTransactionEventProperty(int propertyID) {
            var db = new SqlDatabase(connectionString);
            using (var cmd = db.GetStoredProcCommand("TransactionEventProperties_DeleteByID")) {
                db.AddInParameter(cmd, "TransactionEventPropertyID", DbType.Int32, propertyID);
                db.ExecuteNonQuery(cmd);
            }
        }

        /// <summary>
        /// Overwrites every column of the rule keyed by TransactionEventRuleID. EventProperties is
        /// not written here; properties are saved through the property methods instead.
        /// </summary>
        public void UpdateTransactionEventRule(TransactionEventRule rule) {
            var db = new SqlDatabase(connectionString);
            using (var cmd = db.GetStoredProcCommand("TransactionEventRules_UpdateByID")) {
                db.AddInParameter(cmd, "TransactionEventRuleID", DbType.Int32, rule.TransactionEventRuleID);
                db.AddInParameter(cmd, "TranType", DbType.AnsiString, rule.TransactionType);
                db.AddInParameter(cmd, "SubTranType", DbType.AnsiString, rule.SubTransactionType);
                db.AddInParameter(cmd, "EventType", DbType.Int32, rule.EventType);
                db.AddInParameter(cmd, "Action", DbType.Int32, rule.EventAction);
                db.ExecuteNonQuery(cmd);
            }
        }


        /// <summary>
        /// Returns the first row, or null when no rule has this key.
        /// TransactionEventRule.GetTransactionEventRule passes that null through as its own result.
        /// </summary>
        public TransactionEventsDataSet.TransactionEventRulesRow GetTransactionEventRule(int ruleID) {
            var db = new SqlDatabase(connectionString);
            using (var cmd = db.GetStoredProcCommand("TransactionEventRules_RetrieveByID")) {
                var dataSource = new TransactionEventsDataSet();
                db.AddInParameter(cmd, "TransactionEventRuleID", DbType.Int32, ruleID);
                db.LoadDataSet(cmd, dataSource, dataSource.TransactionEventRules.TableName);
                return dataSource.TransactionEventRules.Count > 0 ? dataSource.TransactionEventRules[0] : null;
            }
        }

        /// <summary>
        /// Only the command is disposed, so the returned table and its rows stay usable after the
        /// using block ends.
        /// </summary>
        public TransactionEventsDataSet.TransactionEventRulesDataTable GetAllEventRules() {
            var db = new SqlDatabase(connectionString);
            using (var cmd = db.GetStoredProcCommand("TransactionEventRules_RetrieveAll")) {
                var dataSource = new TransactionEventsDataSet();
                db.LoadDataSet(cmd, dataSource, dataSource.TransactionEventRules.TableName);
                return dataSource.TransactionEventRules;
            }
        }

        /// <summary>
        /// Both arguments are bound as given, including null or empty values; there is no special
        /// case like the one in the four-field lookup above.
        /// </summary>
        public TransactionEventsDataSet.TransactionEventRulesDataTable GetEventRules(string tranType, string subTranType) {
            var db = new SqlDatabase(connectionString);
            using (var cmd = db.GetStoredProcCommand("TransactionEventRules_RetrieveByTranTypeSubTranType")) {
                var dataSource = new TransactionEventsDataSet();
                db.AddInParameter(cmd, "TranType", DbType.AnsiString, tranType);
                db.AddInParameter(cmd, "SubTranType", DbType.AnsiString, subTranType);
                db.LoadDataSet(cmd, dataSource, dataSource.TransactionEventRules.TableName);
                return dataSource.TransactionEventRules;
            }
        }

        /// <summary>
        /// Returns every property whose TransactionEventRuleID equals ruleID.
        /// TransactionEventRule.GetRulesWithProperties calls this once for each rule it keeps.
        /// </summary>
        public TransactionEventsDataSet.TransactionEventPropertiesDataTable GetPropertiesForRule(int ruleID) {
            var db = new SqlDatabase(connectionString);
            using (var cmd = db.GetStoredProcCommand("TransactionEventProperties_RetrieveByRuleID")) {
                var dataSource = new TransactionEventsDataSet();
                db.AddInParameter(cmd, "TransactionEventRuleID", DbType.Int32, ruleID);
                db.LoadDataSet(cmd, dataSource, dataSource.TransactionEventProperties.TableName);
                return dataSource.TransactionEventProperties;
            }
        }

        /// <summary>
        /// Fills the dataset's queue table and returns it; TransactionEventQueue.GetOpenQueueItems
        /// turns each row into an object.
        /// </summary>
        public TransactionEventsDataSet.TransactionEventQueueDataTable GetOpenQueueItems() {
            var db = new SqlDatabase(connectionString);
            using (var cmd = db.GetStoredProcCommand("")) {
                var dataSource = new TransactionEventsDataSet();
                db.LoadDataSet(cmd, dataSource, dataSource.TransactionEventQueue.TableName);
                return dataSource.TransactionEventQueue;
            }
        }
    }
}
