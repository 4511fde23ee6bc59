/*
 * Maps rows of the transaction event queue table into objects. GetOpenQueueItems fetches the table
 * through TransactionEventsDataAccess, converts each row with LoadDetailsFromDataRow and keeps
 * every non-null result in table order.
 */
using System;
using System.Collections.Generic;
using LandaRen.Core.Transactions.DataAccess;
using DA = LandaRen.Core.Transactions.DataAccess;

namespace LandaRen.Core.Transactions {
    public class TransactionEventQueue {
        public TransactionEventQueue() {
        }

        /// <summary>
        /// Primary key
        /// </summary>
        public int TransactionQueueID { get; set; }

        /// <summary>
        /// References Transactions' primary key
        /// </summary>
        public int TrackingNumber { get; set; }

        /// <summary>
        /// references TransactionEventRules' primary key
        /// </summary>
        public int TransactionEventRuleID { get; set; }

        public DateTime DateCreated { get; set; }

        /// <summary>
        /// date event was processed
        /// </summary>
        public DateTime? DateProcessed { get; set; }

        /// <summary>
        /// date event errored
        /// </summary>
        public DateTime? DateErrored { get; set; }

        /// <summary>
        /// reason for error
        /// </summary>
        public string ProcessingResult { get; set; }

        public static List<TransactionEventQueue> GetOpenQueueItems(string connectionString) {
            var queue = new List<TransactionEventQueue>();
            var dataAccess = new TransactionEventsDataAccess(connectionString);

            foreach (TransactionEventsDataSet.TransactionEventQueueRow row in dataAccess.GetOpenQueueItems()) {
                var eventQueue = LoadDetailsFromDataRow(row);
                if (eventQueue != null) {
                    queue.Add(eventQueue);
                }
            }
            return queue;
        }

        private static TransactionEventQueue LoadDetailsFromDataRow(TransactionEventsDataSet.TransactionEventQueueRow row) {
            if (row == null) {
                return null;
            }
            var queueItem = new TransactionEventQueue();
            // DateCreated and TransactionEventQueueID are read without null checks, so those
            // columns must hold values. If either is null, the typed row's getter throws.
            queueItem.DateCreated = row.DateCreated;
            // The nullable dates are left null when their columns are null. A null DateProcessed
            // and a null DateErrored therefore mean neither time has been recorded.
            if (!row.IsDateErroredNull()) {
                queueItem.DateErrored = row.DateErrored;
            }
            if (!row.IsDateProcessedNull()) {
                queueItem.DateProcessed = row.DateProcessed;
            }
            queueItem.ProcessingResult = row.IsProcessingResultNull() ? string.Empty : row.ProcessingResult;
            // A null tracking number or rule ID becomes 0. A null column and a stored 0 therefore
            // produce the same value.
            queueItem.TrackingNumber = row.IsTrackingNumberNull() ? 0 : row.TrackingNumber;
            queueItem.TransactionEventRuleID = row.IsTransactionEventRuleIDNull() ? 0 : row.TransactionEventRuleID;
            queueItem.TransactionQueueID = row.TransactionEventQueueID;
            return queueItem;
        }
    }
}
