namespace LandaRen.Core.Notifications
{
    using System;

    /// <summary>
    /// This class is a wrapper for holding the filter data
    /// </summary> 
    internal class GroupNotificationCriteria
    {
        /// <summary>
        /// Gets or sets the tracking number.
        /// </summary>
        /// <value>The tracking number.</value>
        public int TrackingNumber { get; set; }

        /// <summary>
        /// Gets or sets the notified date time.
        /// </summary>
        /// <value>The notified date time.</value>
        public DateTime NotifiedDateTime { get; set; }
    }
}
