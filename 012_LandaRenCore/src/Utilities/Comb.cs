using System;
using System.Text;

namespace LandaRen.Core.Utilities
{
    /// <summary>
    /// Comb GUID generator. Creates a GUID number that is 'sortable'
    /// in SQL Server, yet maintains the look and feel of a GUID.
    /// </summary>
    /// <remarks>
    /// Comb algorithm (based VersionOne.data.Comb: http://www.informit.com/articles/article.aspx?p=25862&seqNum=3)
    /// In this technique, the random bytes in the GUID are replaced with 
    /// sequential bytes based on the current date and time. 
    /// The date is composed of two parts, the number of days since 
    /// Jan. 1, 1900, and the number of ticks since midnight
    /// of the current day. These two parts allow 
    /// the comb algorithm to uniquely identify a GUID down to a 
    /// thousandth of a second, ensuring a more unique number than standard GUIDs. 
    /// Because the GUIDs are created with increasing date values, SQL Server is able
    /// to quickly insert the GUIDs in a sorted order, eliminating fragmentation and 
    /// increasing performance. 
    /// </remarks>
    /// <example>
    /// // Return a new GUID
    /// Guid guid = Comb.NewComb();
    /// 
    /// // Return the text value of the GUID
    /// string s = Comb.NewComb().ToString();
    /// 
    /// // Retrieve the creation date from a COMB
    /// DateTime d = Comb.GetDateFromComb(Comb.NewComb());
    /// </example>
    public class Comb
    {
        /// <summary>
        /// Generates a new type 4 COMB algorithm GUID.
        /// This GUID contains a time stamp in its last 6 bytes,
        /// and is a type 4 GUID.
        /// </summary>
        /// <returns></returns>
        public static Guid NewComb()
        {
            byte[] guidArray = Guid.NewGuid().ToByteArray();

            // Get the days and milliseconds which will be used to build
            // the byte string 
            DateTime baseDate = new DateTime(1900, 1, 1);
            DateTime now = DateTime.Now;

            // Get the days and milliseconds from base date to now
            TimeSpan days = new TimeSpan(now.Ticks - baseDate.Ticks);
            TimeSpan milliseconds = new TimeSpan(now.Ticks - new DateTime(now.Year, now.Month, now.Day).Ticks);

            // Convert to a byte array
            // Note that SQL Server is accurate to 1/300th of a second,
            // so we divide by 3.33333333333 instead of 10
            byte[] daysArray = BitConverter.GetBytes(days.Days);
            byte[] milliSecondsArray = BitConverter.GetBytes((long)(milliseconds.TotalMilliseconds / 3.333333));

            // Reverse the bytes to match SQL Servers ordering
            Array.Reverse(daysArray);
            Array.Reverse(milliSecondsArray);

            // Copy the bytes into the guid
            Array.Copy(daysArray, daysArray.Length - 2, guidArray, guidArray.Length - 6, 2);
            Array.Copy(milliSecondsArray, milliSecondsArray.Length - 4, guidArray, guidArray.Length - 4, 4);

            return new Guid(guidArray);
        }

        /// <summary>
        /// Returns the date/time created of a COMB. Note that this is accurate
        /// to 1/300th of a second. Use this method only on COMB's created
        /// through the NewComb() method.
        /// </summary>
        /// <param name="guid"></param>
        /// <returns></returns>
        public static DateTime GetDateFromComb(Guid guid)
        {
            DateTime baseDate = new DateTime(1900, 1, 1);
            byte[] daysArray = new byte[4];
            byte[] milliSecondsArray = new byte[4];

            // Get the GUID to extract bytes from
            byte[] guidArray = guid.ToByteArray();

            // Copy the date parts of the GUID to the respective byte 
            // arrays.
            Array.Copy(guidArray, guidArray.Length - 6, daysArray, 2, 2);
            Array.Copy(guidArray, guidArray.Length - 4, milliSecondsArray, 0, 4);

            // Reverse the bytes to put them into the proper order
            Array.Reverse(daysArray);
            Array.Reverse(milliSecondsArray);

            // Convert the bytes to ints
            int days = BitConverter.ToInt32(daysArray, 0);
            int milliseconds = BitConverter.ToInt32(milliSecondsArray, 0);

            DateTime date = baseDate.AddDays(days);
            date = date.AddMilliseconds(milliseconds * 3.333333);

            return date;
        }


    }
}
