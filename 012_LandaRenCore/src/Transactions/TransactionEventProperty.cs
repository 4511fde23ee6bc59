using System.Collections.Generic;
using System.Data;
using LandaRen.Core.Transactions.DataAccess;
using DA = LandaRen.Core.Transactions.DataAccess;

namespace LandaRen.Core.Transactions {
    /// <summary>
    /// One row of TransactionEventProperties. PropertyValue is kept as raw XML text and is only
    /// parsed when GetPropertyBag is called.
    /// </summary>
    public class TransactionEventProperty {

        /// <summary>
        /// Primary key
        /// </summary>
        public int TransactionEventPropertyID { get; set; }

        /// <summary>
        /// References TransactionEventRules' primary key 
        /// </summary>
        public int TransactionEventRuleID { get; set; }

        /// <summary>
        /// holds an XML representation of different types of property values. 
        /// These types are defined in the other classes.
        /// </summary>
        public string PropertyValue { get; set; }

        /// <summary>
        /// convert propertyXML to its corresponding property bag
        /// </summary>
        /// <returns>propertybag</returns>
        public TransactionEventPropertyBag GetPropertyBag() {
            // Parsing happens on every call and nothing is cached. An empty PropertyValue, which
            // is what a null column loads as, makes the XML load throw rather than return an empty
            // bag.
            var bag = new TransactionEventPropertyBag(this.PropertyValue);
            return bag;
        }

        /// <summary>
        /// Update existing object in database
        /// </summary>
        /// <param name="property"></param>
        /// <param name="connectionString"></param>
        public static void UpdateTransactionEventProperty(TransactionEventProperty property, string connectionString) {
            // Each static helper builds its own data access object from the connection string, so
            // calls share no connection or transaction.
            var dataAccess = new TransactionEventsDataAccess(connectionString);
            dataAccess.UpdateTransactionEventProperty(property);
        }

        /// <summary>
        /// Add to the database
        /// </summary>
        /// <param name="property"></param>
        /// <param name="connectionString"></param>
        public static void InsertTransactionEventProperty(TransactionEventProperty property, string connectionString) {
            var dataAccess = new TransactionEventsDataAccess(connectionString);
            dataAccess.InsertTransactionEventProperty(property);
        }

        /// <summary>
        /// Delete an existing property. Possibly attached to Rule
        /// </summary>
        /// <param name="propertyID"></param>
        /// <param name="connectionString"></param>
        public static void DeleteEventProperty(int propertyID, string connectionString) {
            // Only the property row with this ID is targeted. The rule it belongs to is left
            // untouched.
            var dataAccess = new TransactionEventsDataAccess(connectionString);
            dataAccess.DeleteTransactionEventProperty(propertyID);
        }

        /// <summary>
        /// Retrieve by pk
        /// </summary>
        /// <param name="ruleID"></param>
        /// <param name="connectionString"></param>
        /// <returns></returns>
        public static TransactionEventProperty GetPropertyByID(int ruleID, string connectionString) {
            // The argument is passed on as the property's primary key even though the parameter is
            // named ruleID. It is not a rule ID.
            var dataAccess = new TransactionEventsDataAccess(connectionString);
            // Returns null when no row matches, because the data access layer returns null for an
            // empty result.
            return LoadDetailsFromDataRow(dataAccess.GetPropertyByID(ruleID));
        }

        /// <summary>
        /// Retrieve Properties attached to a rule
        /// </summary>
        /// <param name="ruleID"></param>
        /// <param name="connectionString"></param>
        /// <returns></returns>
        public static List<TransactionEventProperty> GetPropertiesForRule(int ruleID, string connectionString) {
            var properties = new List<TransactionEventProperty>();
            var dataAccess = new TransactionEventsDataAccess(connectionString);
            // The rows come back in whatever order the stored procedure returns them. Rows that
            // load as null are skipped, so an unknown rule gives an empty list, not null.
            foreach (TransactionEventsDataSet.TransactionEventPropertiesRow row in dataAccess.GetPropertiesForRule(ruleID)) {
                var property = LoadDetailsFromDataRow(row);
                if (property != null) {
                    properties.Add(property);
                }
            }
            return properties;
        }

        private static TransactionEventProperty LoadDetailsFromDataRow(TransactionEventsDataSet.TransactionEventPropertiesRow row) {
             // A null row maps to null, which is how callers tell "not found" apart.
             if(row == null){return null;}
            var property = new TransactionEventProperty
                      	{
                      		PropertyValue = row.IsPropertyValueNull() ? string.Empty : row.PropertyValue,
                      		TransactionEventPropertyID = row.TransactionEventPropertyID,
                      		TransactionEventRuleID = row.TransactionEventRuleID,
                      	};
        	return property;
        }
    }
}
