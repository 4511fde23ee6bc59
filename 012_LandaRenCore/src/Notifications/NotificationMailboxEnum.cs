/*
 * Mailbox choices for notifications, with explicit values Inbox 1 and Sent 2.
 */
namespace LandaRen.Core.Notifications
{
    public enum NotificationMailboxEnum : int
    {
        Inbox = 1,
        Sent = 2
    }
}
