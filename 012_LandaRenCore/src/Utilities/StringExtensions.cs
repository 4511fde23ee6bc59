using System;
using System.Linq;
using LandaRen.Core.Utilities;
namespace LandaRen.Core.Utilities
{
   public static class StringExtensions
    {
      public static bool ToBool(this string data)
      {
         return Change.ToBool(data);
      }
      public static bool ToBool(this string data, bool defaultValue)
      {
         return Change.ToBool(data, defaultValue);
      }
      public static double ToDouble(this string data)
      {
         return Change.ToDouble(data);
      }
      public static double ToDouble(this string data, double defaultValue)
      {
         return Change.ToDouble(data, defaultValue);
      }
      public static Guid ToGuid(this string data)
      {
         return Change.ToGuid(data);
      }
      public static int ToInt(this string data)
      {
         return Change.ToInt(data);
      }
      public static int ToInt(this string data, int defaultValue)
      {
         return Change.ToInt(data, defaultValue);
      }
      public static long ToLong(this string data)
      {
         return Change.ToLong(data);
      }
      public static long ToLong(this string data, long defaultValue)
      {
         return Change.ToLong(data, defaultValue);
      }
      /// <summary>
      /// Keeps only the digits, so "(555) 123-4567" becomes "5551234567". Null or empty input gives
      /// an empty string.
      /// </summary>
      public static string ToNumeric(this string data)
      {
         if (string.IsNullOrEmpty(data))
            return string.Empty;

         string retVal = string.Empty;

         for (int i = 0; i < data.Length; i++)
         {
            string current = data.Substring(i, 1);
            if(current.IsNumeric())
               retVal += current;
         }

         return retVal;
      }

      /// <summary>
      /// Check if this is a number.
      /// </summary>
      /// <param name="data"></param>
      /// <returns></returns>
      public static bool IsNumeric(this string data)
      {
          double d;
          // NumberStyles.Any with the invariant culture also accepts thousands separators,
          // exponents, parentheses and spaces, so "1,000", "(5)" and "1e3" all return true. Null
          // returns false.
          return double.TryParse(Convert.ToString(data), System.Globalization.NumberStyles.Any, System.Globalization.NumberFormatInfo.InvariantInfo, out d);
      }
      
      /// <summary>
      /// Check if a value matches the "Rimage" default date format - yyyyMMdd.
      /// This format is used by VOS as well.
      /// </summary>
      /// <param name="data"></param>
      /// <returns></returns>
      public static bool IsVOSDate(this string data)
      {
          //Rimage format.
          DateTime retVal;
          // Exactly eight digits in yyyyMMdd order that form a real date. A month of 13 or a day
          // past the end of the month returns false. AdjustToUniversal does not change the result.
          return DateTime.TryParseExact(data,
                                        "yyyyMMdd",
                                        new System.Globalization.CultureInfo("en-US"),
                                        System.Globalization.DateTimeStyles.AdjustToUniversal,
                                        out retVal);
      }

      /// <summary>
      /// If the path is not null or empty, determine if it exists, and then delete it if it does.
      /// </summary>
      /// <param name="path"></param>
      public static void DeleteFileIfExists(this string path)
      {
         FileUtility.DeleteIfExists(path);
      }

      public static string EmptyIfNull(this string unknownString)
      {
         // Empty strings come back unchanged; only null becomes "".
         if (unknownString != null)
            return unknownString;

         return "";
      }

    }
}
