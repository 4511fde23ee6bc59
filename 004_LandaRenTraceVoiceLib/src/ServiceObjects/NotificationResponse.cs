/*
 * Carries an untyped ArrayList of notifications, created empty with each instance.
 */
using System.Collections;
namespace LandaRen.TraceVoice.Lib.ServiceObjects
{
    [System.Serializable]
    public class NotificationResponse
    {
        public ArrayList NotificationsList = new ArrayList();
    }
}
