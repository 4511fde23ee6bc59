/*
 * Represents one transaction event rule and offers static helpers that create a
 * TransactionEventsDataAccess from the caller's connection string on every call. Reads go through
 * LoadDetailsFromDataRow, which drops any row without a transaction type, so every returned rule
 * has a non-empty TransactionType. Only GetRulesWithProperties fills EventProperties, calling
 * TransactionEventProperty.GetPropertiesForRule for each rule it keeps; every other load leaves
 * that list null.
 */
using System.Collections.Generic;
using LandaRen.Core.Transactions.DataAccess;

namespace LandaRen.Core.Transactions {
    public class TransactionEventRule {
        public TransactionEventRule() {
        }

        /// <summary>
        /// Primary key
        /// </summary>
        public int TransactionEventRuleID { get; set; }

        public string TransactionType { get; set; }

        public string SubTransactionType { get; set; }

        public TransactionEventTypes EventType { get; set; }

        public TransactionEventActions EventAction { get; set; }

        /// <summary>
        /// Properties attached to this rule
        /// </summary>
        public List<TransactionEventProperty> EventProperties { get; set; }

        public static void DeleteEventRule(int ruleID, string connectionString) {
            var dataAccess = new TransactionEventsDataAccess(connectionString);
            dataAccess.DeleteTransactionEventRule(ruleID);
        }

        public static void UpdateTransactionEventRule(TransactionEventRule rule, string connectionString) {
            var dataAccess = new TransactionEventsDataAccess(connectionString);
            dataAccess.UpdateTransactionEventRule(rule);
        }

        public static void InsertTransactionEventRule(TransactionEventRule rule, string connectionString) {
            var dataAccess = new TransactionEventsDataAccess(connectionString);
            dataAccess.InsertTransactionEventRule(rule);
        }

        /// <summary>
        /// Returns null when no row matches, and also when the matching row has no transaction
        /// type.
        /// </summary>
        public static TransactionEventRule GetTransactionEventRule(int ruleID, string connectionString) {
            var dataAccess = new TransactionEventsDataAccess(connectionString);
            return LoadDetailsFromDataRow(dataAccess.GetTransactionEventRule(ruleID));
        }

        public static List<TransactionEventRule> GetAllEventRules(string connectionString) {
            var dataAccess = new TransactionEventsDataAccess(connectionString);
            var table = dataAccess.GetAllEventRules();
            var rules = new List<TransactionEventRule>();
            foreach (TransactionEventsDataSet.TransactionEventRulesRow row in table) {
                var rule = LoadDetailsFromDataRow(row);
                if (rule != null) {
                    rules.Add(rule);
                }
            }
            return rules;
        }

        /// <summary>
        /// The lookup uses the given rule's TransactionType, EventType and EventAction, plus
        /// SubTransactionType only when it is non-empty. The rule's ID plays no part in the match.
        /// </summary>
        public static List<TransactionEventRule> GetTransactionEventRulesByTranTypeSubTranTypeEventTypeAction(TransactionEventRule newRule, string connectionString) {
            var dataAccess = new TransactionEventsDataAccess(connectionString);
            var table = dataAccess.GetTransactionEventRulesByTranTypeSubTranTypeEventTypeAction(newRule);
            var rules = new List<TransactionEventRule>();
            foreach (TransactionEventsDataSet.TransactionEventRulesRow row in table) {
                var rule = LoadDetailsFromDataRow(row);
                if (rule != null) {
                    rules.Add(rule);
                }
            }
            return rules;
        }

        /// <summary>
        /// Retrieve rules for a transaction type together with their properties
        /// </summary>
        public static List<TransactionEventRule> GetRulesWithProperties(string tranType, string subTranType, string connectionString) {
            // Runs one rules query plus one properties query for each rule it keeps. For three
            // rules that is four round trips, each through a new SqlDatabase.
            var rules = new List<TransactionEventRule>();
            var dataAccess = new TransactionEventsDataAccess(connectionString);
            foreach (TransactionEventsDataSet.TransactionEventRulesRow row in dataAccess.GetEventRules(tranType, subTranType)) {
                var rule = LoadDetailsFromDataRow(row);
                if (rule != null) {
                    rule.EventProperties = TransactionEventProperty.GetPropertiesForRule(rule.TransactionEventRuleID, connectionString);
                    rules.Add(rule);
                }
            }
            return rules;
        }

        private static TransactionEventRule LoadDetailsFromDataRow(TransactionEventsDataSet.TransactionEventRulesRow row) {
            if (row == null) {
                return null;
            }
            var rule = new TransactionEventRule();
            // The casts do not check ranges, so a stored number that matches no enum member is
            // kept as that raw value.
            rule.EventAction = (TransactionEventActions)row.Action;
            rule.EventType = (TransactionEventTypes)row.EventType;
            // A null SubTranType becomes an empty string, so callers never see null here.
            rule.SubTransactionType = row.IsSubTranTypeNull() ? string.Empty : row.SubTranType;
            rule.TransactionEventRuleID = row.TransactionEventRuleID;
            rule.TransactionType = row.IsTranTypeNull() ? string.Empty : row.TranType;
            // Rules without a transaction type are discarded. For example, a NULL TranType gives
            // TransactionType "" and the method returns null, so the list methods skip that row.
            if (!string.IsNullOrEmpty(rule.TransactionType)) {
                return rule;
            }
            return null;
        }
    }
}
