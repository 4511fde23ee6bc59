using System;
using System.Linq;
using System.Text;
using System.Globalization;
using LandaRen.Core.Utilities;

namespace LandaRen.Core.Utilities
{
    /// <summary>
    /// <para>
    /// Provide utility methods to assist
    /// with DateTime object manipulation
    /// </para>
    /// </summary>
    /// <remarks>
    /// <para>
    /// Useful
    /// </para>
    /// </remarks>
    public static class DateUtilities
    {
        private const String AES_FORMAT = "yyyyMMdd";
        private const String AES_FORMAT_DASHES = "yyyy-MM-dd";
        private const String AES_DATETIME_FORMAT = "yyyyMMdd HHmmss";

        /// <summary>
        /// Convert date to a SQL SmallDateTime format number of minutes.
        /// </summary>
        /// <param name="date">DateTime value to be converted to SmallDateTime precision.</param>
        /// <returns>Returns value that fits into SQL SmallDateTime parameter/field</returns>
        public static DateTime ConvertToSqlSmalldatetime(DateTime date)
        {
            date = DateTime.Parse((date.AddSeconds(30)).ToString("MM/dd/yyyy HH:mm", CultureInfo.InvariantCulture), CultureInfo.InvariantCulture);
            return date;
        }

        /// <summary>
        /// Return if given date is the same day as passed day.
        /// </summary>
        /// <param name="date">Return this DateTime if the same day as comparator</param>
        /// <param name="compareAgainst">Comparator</param>
        /// <returns>true if the same day</returns>
        public static Boolean IsSameDayAs(this DateTime date, DateTime compareAgainst)
        {
            return GetStartOfDay(date) == GetStartOfDay(compareAgainst);
        }

        public static Boolean IsNotSameDayAs(this DateTime date, DateTime compareAgainst)
        {
            return GetStartOfDay(date) != GetStartOfDay(compareAgainst);
        }

        /// <summary>
        /// Generates an xml queryable format char sequence date from DateTime object
        /// </summary>
        /// <param name="time">The DateTime to convert into the string</param>
        /// <returns>String representation of DateTime that is XML compliant</returns>
        public static string DateTimeToXmlString(DateTime time)
        {
            if (time.Kind == DateTimeKind.Local) time = time.ToUniversalTime();
            StringBuilder dateString = new StringBuilder();
            dateString.Append(time.Year.ToString("0000"));
            dateString.Append("-");
            dateString.Append(time.Month.ToString("00"));
            dateString.Append("-");
            dateString.Append(time.Day.ToString("00"));
            dateString.Append("T");
            dateString.Append(time.Hour.ToString("00"));
            dateString.Append(":");
            dateString.Append(time.Minute.ToString("00"));
            dateString.Append(":");
            dateString.Append(time.Second.ToString("00"));
            double milli = time.Millisecond / 1000.0;
            if (milli > 0 && milli < 1)
            {
                string millisecond = milli.ToString("0.0###############");
                dateString.Append(".");
                dateString.Append(millisecond.Substring(2, millisecond.Length - 2));
            }
            dateString.Append("Z");
            return dateString.ToString();
        }

        /// <summary>
        /// Converts an AES date into a .Net DateTime object
        /// </summary>
        /// <param name="date">Date value in AES string format</param>
        /// <returns>.Net Date representation of the AES date</returns>
        public static DateTime GetDateFromAesString(string date)
        {
            if ((date + string.Empty) == string.Empty) return new DateTime(0);

            try
            {
                return DateTime.ParseExact(date, AES_FORMAT, new CultureInfo("en-us", true));
            }
            catch (FormatException)
            {
                return new DateTime(0);
            }
            catch (ArgumentException)
            {
                return new DateTime(0);
            }
        }

        /// <summary>
        /// Converts an AES date into a .Net DateTime object
        /// </summary>
        /// <param name="date">Date value in AES string format</param>
        /// <param name="time">Time value in 24-hour format</param>
        /// <returns>.Net Date representation of the AES date and time</returns>
        public static DateTime GetDateFromAesString(string date, string time)
        {
            if ((date + string.Empty) == string.Empty) return new DateTime(0);

            try
            {
                int iYear = (date.Substring(0, 4)).ToInt();
                int iMonth = (date.Substring(4, 2)).ToInt();
                int iDay = (date.Substring(6, 2)).ToInt();

                int iHours = (time.Substring(0, 2)).ToInt();

                int iMinutes = (time.Substring(2, 2)).ToInt();

                int iSeconds = (time.Substring(4, 2)).ToInt();

                return new DateTime(iYear, iMonth, iDay, iHours, iMinutes, iSeconds);
            }
            catch (FormatException)
            {
                return new DateTime(0);
            }
            catch (ArgumentException)
            {
                return new DateTime(0);
            }
        }

        /// <summary>
        /// Converts an AES date into a .Net DateTime object
        /// </summary>
        /// <param name="date">Date value in AES string format</param>
        /// <returns>.Net Date representation of the AES date</returns>
        public static DateTime GetDateFromAesDashesString(string date)
        {
            if ((date + string.Empty) == string.Empty) return new DateTime(0);

            try
            {
                return DateTime.ParseExact(date, AES_FORMAT_DASHES, new CultureInfo("en-us", true));
            }
            catch (FormatException)
            {
                return new DateTime(0);
            }
            catch (ArgumentException)
            {
                return new DateTime(0);
            }
        }

        /// <summary>
        /// Converts a .Net DateTime object into an AES string
        /// </summary>
        /// <param name="date">.Net Date representation of the AES date</param>
        /// <returns>Date value in AES string format, e.g. 20070115</returns>
        public static string DateToAesString(DateTime date)
        {
            return date.ToString(AES_FORMAT);
        }
        public static string ToVOSDate(this DateTime date)
        {
            return date.ToString(AES_FORMAT);
        }
        public static string ToVOSDateAndTime(this DateTime date)
        {
            return date.ToString(AES_DATETIME_FORMAT);
        }

        /// <summary>
        /// Converts a .Net DateTime object into an AES string
        /// </summary>
        /// <param name="date">.Net Date representation of the AES date</param>
        /// <returns>Date value in AES string format, e.g. 2007-01-15</returns>
        public static string DateToAesDashesString(DateTime date)
        {
            return date.ToString(AES_FORMAT_DASHES);
        }

        /// <summary>
        /// Gets the first day of the quarter
        /// </summary>
        /// <param name="year">The year</param>
        /// <param name="quarter">The quarter</param>
        /// <returns>The first day of the quarter</returns>
        public static DateTime GetStartOfQuarter(int year, QuartersEnum quarter)
        {
            if (quarter == QuartersEnum.First)
            {
                return new DateTime(year, 1, 1, 0, 0, 0, 0);
            }
            else if (quarter == QuartersEnum.Second)
            {
                return new DateTime(year, 4, 1, 0, 0, 0, 0);
            }
            else if (quarter == QuartersEnum.Third)
            {
                return new DateTime(year, 7, 1, 0, 0, 0, 0);
            }
            else
            {
                return new DateTime(year, 10, 1, 0, 0, 0, 0);
            }
        }

        /// <summary>
        /// Gets the last day of the quarter
        /// </summary>
        /// <param name="year">The year</param>
        /// <param name="quarter">The quarter</param>
        /// <returns>The last day of the quarter</returns>
        public static DateTime GetEndOfQuarter(int year, QuartersEnum quarter)
        {
            if (quarter == QuartersEnum.First)
            {
                return new DateTime(year, 3, DateTime.DaysInMonth(year, 3), 23, 59, 59, 999);
            }
            else if (quarter == QuartersEnum.Second)
            {
                return new DateTime(year, 6, DateTime.DaysInMonth(year, 6), 23, 59, 59, 999);
            }
            else if (quarter == QuartersEnum.Third)
            {
                return new DateTime(year, 9, DateTime.DaysInMonth(year, 9), 23, 59, 59, 999);
            }
            else
            {
                return new DateTime(year, 12, DateTime.DaysInMonth(year, 12), 23, 59, 59, 999);
            }
        }

        /// <summary>
        /// Gets the quarter for a specific month
        /// </summary>
        /// <param name="month">The month</param>
        /// <returns>The quarter</returns>
        public static QuartersEnum GetQuarter(int month)
        {
            if (month <= 3)
            {
                return QuartersEnum.First;
            }
            else if (month >= 4 && month <= 6)
            {
                return QuartersEnum.Second;
            }
            else if (month >= 7 && month <= 9)
            {
                return QuartersEnum.Third;
            }
            else
            {
                return QuartersEnum.Fourth;
            }
        }

        /// <summary>
        /// Gets the last day of the last quarter
        /// </summary>
        /// <returns>The last day of the last quarter</returns>
        public static DateTime GetEndOfLastQuarter()
        {
            if (DateTime.Now.Month <= 3)
            {
                return DateUtilities.GetEndOfQuarter(DateTime.Now.Year - 1, DateUtilities.GetQuarter(12));
            }
            else
            {
                return DateUtilities.GetEndOfQuarter(DateTime.Now.Year, DateUtilities.GetQuarter(DateTime.Now.Month - 3));
            }
        }

        /// <summary>
        /// Gets the first day of the last quarter
        /// </summary>
        /// <returns>The first day of the last quarter</returns>
        public static DateTime GetStartOfLastQuarter()
        {
            if (DateTime.Now.Month <= 3)
            {
                return DateUtilities.GetStartOfQuarter(DateTime.Now.Year - 1, DateUtilities.GetQuarter(12));
            }
            else
            {
                return DateUtilities.GetStartOfQuarter(DateTime.Now.Year, DateUtilities.GetQuarter(DateTime.Now.Month - 3));
            }
        }

        /// <summary>
        /// Gets the first day of the current quarter
        /// </summary>
        /// <returns>The first day of the current quarter</returns>
        public static DateTime GetStartOfCurrentQuarter()
        {
            return DateUtilities.GetStartOfQuarter(DateTime.Now.Year, DateUtilities.GetQuarter(DateTime.Now.Month));
        }

        /// <summary>
        /// Gets the last day of the current quarter
        /// </summary>
        /// <returns>The last day of the current quarter</returns>
        public static DateTime GetEndOfCurrentQuarter()
        {
            return DateUtilities.GetEndOfQuarter(DateTime.Now.Year, DateUtilities.GetQuarter(DateTime.Now.Month));
        }

        /// <summary>
        /// Gets the first day of the last week
        /// </summary>
        /// <returns>The first day of the last week</returns>
        public static DateTime GetStartOfLastWeek()
        {
            int iDayOfWeek = (int)DateTime.Now.DayOfWeek + 7;
            DateTime startDate = DateTime.Now.Subtract(TimeSpan.FromDays(iDayOfWeek));
            return new DateTime(startDate.Year, startDate.Month, startDate.Day, 0, 0, 0, 0);
        }

        /// <summary>
        /// Gets the last day of the last week
        /// </summary>
        /// <returns>The last day of the last week</returns>
        public static DateTime GetEndOfLastWeek()
        {
            DateTime endDate = DateUtilities.GetStartOfLastWeek().AddDays(6);
            return new DateTime(endDate.Year, endDate.Month, endDate.Day, 23, 59, 59, 999);
        }

        /// <summary>
        /// Gets the first day of the current week
        /// </summary>
        /// <returns>The first day of the current week</returns>
        public static DateTime GetStartOfCurrentWeek()
        {
            int iDayOfWeek = (int)DateTime.Now.DayOfWeek;
            DateTime startDate = DateTime.Now.Subtract(TimeSpan.FromDays(iDayOfWeek));
            return new DateTime(startDate.Year, startDate.Month, startDate.Day, 0, 0, 0, 0);
        }

        /// <summary>
        /// Gets the last day of the current week
        /// </summary>
        /// <returns>The last day of the current week</returns>
        public static DateTime GetEndOfCurrentWeek()
        {
            DateTime endDate = DateUtilities.GetStartOfCurrentWeek().AddDays(6);
            return new DateTime(endDate.Year, endDate.Month, endDate.Day, 23, 59, 59, 999);
        }

        /// <summary>
        /// Gets the first day of the month
        /// </summary>
        /// <param name="month">The month</param>
        /// <param name="year">The year</param>
        /// <returns>The first day of the month</returns>
        public static DateTime GetStartOfMonth(int month, int year)
        {
            return new DateTime(year, month, 1, 0, 0, 0, 0);
        }
        
        /// <summary>
        /// Gets the last day of the month
        /// </summary>
        /// <param name="month">The month</param>
        /// <param name="year">The year</param>
        /// <returns>The last day of the month</returns>
        public static DateTime GetEndOfMonth(int month, int year)
        {
            return new DateTime(year, month, DateTime.DaysInMonth(year, month), 23, 59, 59, 999);
        }

        /// <summary>
        /// Gets the first day of the last month
        /// </summary>
        /// <returns>The first day of the last month</returns>
        public static DateTime GetStartOfLastMonth()
        {
            if (DateTime.Now.Month == 1)
            {
                return DateUtilities.GetStartOfMonth(12, DateTime.Now.Year - 1);
            }
            else
            {
                return DateUtilities.GetStartOfMonth(DateTime.Now.Month - 1, DateTime.Now.Year);
            }
        }

        /// <summary>
        /// Gets the last day of the last month
        /// </summary>
        /// <returns>The last day of the last month</returns>
        public static DateTime GetEndOfLastMonth()
        {
            if (DateTime.Now.Month == 1)
            {
                return DateUtilities.GetEndOfMonth(12, DateTime.Now.Year - 1);
            }
            else
            {
                return DateUtilities.GetEndOfMonth(DateTime.Now.Month - 1, DateTime.Now.Year);
            }
        }

        /// <summary>
        /// Gets the first day of the current month
        /// </summary>
        /// <returns>The first day of the current month</returns>
        public static DateTime GetStartOfCurrentMonth()
        {
            return DateUtilities.GetStartOfMonth(DateTime.Now.Month, DateTime.Now.Year);
        }

        /// <summary>
        /// Gets the last day of the current month
        /// </summary>
        /// <returns>The last day of the current month</returns>
        public static DateTime GetEndOfCurrentMonth()
        {
            return DateUtilities.GetEndOfMonth(DateTime.Now.Month, DateTime.Now.Year);
        }

        /// <summary>
        /// Gets the first day of the year
        /// </summary>
        /// <param name="year">The year</param>
        /// <returns>The first day of the year</returns>
        public static DateTime GetStartOfYear(int year)
        {
            return new DateTime(year, 1, 1, 0, 0, 0, 0);
        }

        /// <summary>
        /// Gets the last day of the year
        /// </summary>
        /// <param name="year">The year</param>
        /// <returns>The last day of the year</returns>
        public static DateTime GetEndOfYear(int year)
        {
            return new DateTime(year, 12, DateTime.DaysInMonth(year, 12), 23, 59, 59, 999);
        }

        /// <summary>
        /// Gets the first day of the last year
        /// </summary>
        /// <returns>The first day of the last year</returns>
        public static DateTime GetStartOfLastYear()
        {
            return DateUtilities.GetStartOfYear(DateTime.Now.Year - 1);
        }

        /// <summary>
        /// Gets the last day of the last year
        /// </summary>
        /// <returns>The last day of the last year</returns>
        public static DateTime GetEndOfLastYear()
        {
            return DateUtilities.GetEndOfYear(DateTime.Now.Year - 1);
        }

        /// <summary>
        /// Gets the first day of the current year
        /// </summary>
        /// <returns>The first day of the current year</returns>
        public static DateTime GetStartOfCurrentYear()
        {
            return DateUtilities.GetStartOfYear(DateTime.Now.Year);
        }

        /// <summary>
        /// Gets the last day of the current year
        /// </summary>
        /// <returns>The last day of the current year</returns>
        public static DateTime GetEndOfCurrentYear()
        {
            return DateUtilities.GetEndOfYear(DateTime.Now.Year);
        }

        /// <summary>
        /// Gets the first time of the given day
        /// </summary>
        /// <param name="date">The day</param>
        /// <returns>The first time of the day</returns>
        public static DateTime GetStartOfDay(DateTime date)
        {
            return new DateTime(date.Year, date.Month, date.Day, 0, 0, 0, 0);
        }

        /// <summary>
        /// Gets the last time of the given day
        /// </summary>
        /// <param name="date">The day</param>
        /// <returns>The last time of the day</returns>
        public static DateTime GetEndOfDay(DateTime date)
        {
            return new DateTime(date.Year, date.Month, date.Day, 23, 59, 59, 999);
        }

        public static DateTime GetNextBusinessDay(DateTime date)
        {
            return GetNextBusinessDay(date, true);
        }

        public static DateTime GetNextBusinessDay(DateTime date, bool useMidnight)
        {
            DateTime result = date.AddDays(1);
            if (useMidnight)
                result = GetStartOfDay(result);

            if (date.DayOfWeek == DayOfWeek.Friday)
                result = result.AddDays(2);
            else if (date.DayOfWeek == DayOfWeek.Saturday)
                result = result.AddDays(1);

            return result;
        }

        public static DateTime GetBusinessDayFromStartDate(DateTime startDate, int numBusinessDays)
        {
            int durationInDays = 0;
            int leftOver = 0;

            //need to know what our starting day is
            if (startDate.DayOfWeek == DayOfWeek.Saturday)
                durationInDays -= 1; //accounts for start day being on friday. DateTime necessary b/c Saturday is a weekend!!
            else if (startDate.DayOfWeek == DayOfWeek.Sunday)
                durationInDays -= 2; //start day is SUNDAY!! 2 days not counted!!

            durationInDays += (numBusinessDays / 5) * 7; //7 magic number (# days / week)
            leftOver = numBusinessDays % 5; //5 magic number (# days in business week)

            //fix leftOver
            for (int i = 0; i < leftOver; i++) //start at zero
            {
                if (startDate.AddDays(durationInDays).DayOfWeek == DayOfWeek.Friday)
                    durationInDays += 3; //skips past the weekend by adding 3 days to the end
                else if (startDate.AddDays(durationInDays).DayOfWeek == DayOfWeek.Saturday)
                    durationInDays += 2; //skips past the weekend if placement day's on saturday
                else
                    durationInDays = durationInDays + 1;
            }
            return startDate.AddDays(durationInDays);
        }
    }
}
