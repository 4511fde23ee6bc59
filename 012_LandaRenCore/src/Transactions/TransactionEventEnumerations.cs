/*
 * Lists transaction event types and event actions, and gives six of the actions a separate enum
 * naming the kinds of property they use; all values are implicit and numbered by position.
 */
using System;

namespace LandaRen.Core.Transactions
{
    /// <summary>
    /// Values count up from zero, so Created is 0 and PrintNetCompleted is 10; inserting or
    /// reordering members changes every later value.
    /// </summary>
    public enum TransactionEventTypes
    {
        Created,
        Deleted,
        MarkedAsRead,
        MarkedAsCompleted,
        Imported,
        FaxCompleted,
        FaxFailed,
        PatientIndexed,
        QueueStatusChanged,
        Notification,
        PrintNetCompleted
    }

    public enum TransactionEventActions
    {
        Fax,
        Notification,
        Assignment,
        Index,   
        SecurityTransfer,     
        MoveToQueue,
        MarkAsCompleted
    }

    #region Property Enumerations:

    /// <summary>
    /// Each property enum also starts at zero, so User is 0 in every enum that lists it, though the
    /// enums stay separate types.
    /// </summary>
    public enum TransactionEventPropertyFaxTypes
    {
        DestinationCode,
        FaxNumber
    }

    public enum TransactionEventPropertyAssignmentTypes
    {
        User,
        Team
    }

    public enum TransactionEventPropertyIndexTypes
    {
        isIndexPatient,
        accessionCustomFieldID
    }

    public enum TransactionEventPropertyNotificationTypes
    {
        User,
        SecGroup
    }    

    public enum TransactionEventPropertySecurityTransferTypes
    {
        User,
        Team,
        SecGroup
    }

    public enum TransactionEventPropertyMarkAsCompletedTypes
    {
        User,
        Team
    }

    #endregion

}
