using System;
using System.Web;
using System.Globalization;
using System.Drawing;

namespace LandaRen.Core.Utilities
{
    /// <summary>
    /// Safe conversion to/from values. Allows you to do safe conversions
    /// with default values for conversion issues such as when a string
    /// doesn't parse properly or overflows.
    /// </summary>
	public sealed class Change
	{
		#region Object/String to GUID
		/// <summary>
		/// Converts a string to a GUID without throwing an exception.
		/// </summary>
		/// <param name="s">String to convert.</param>
		/// <returns>Empty GUID on failure</returns>
		public static Guid ToGuid(string s)
		{
			try
			{
				return new Guid(s);
			}
			catch
			{
				return Guid.Empty;
			}
		}

        /// <summary>
        /// Converts an object to a GUID without throwing an exception.
        /// Note: if the object was already a GUID, it is simply unboxed and
        /// returned as a GUID. If the object is a string, it is parsed.
        /// Otherwise Empty is returned.
        /// </summary>
        /// <param name="o">Object to convert.</param>
        /// <returns>Empty GUID on failure</returns>
		public static Guid ToGuid(object o)
		{
			if (o is Guid)
				return (Guid) o;
			if (o is string)
				return ToGuid(o as string);
			return Guid.Empty;
		}
		#endregion

        #region String to ARGB Color

        /// <summary>
        /// Converts a string color value into a system Color. Names can be the
        /// full names of the system supported colors such as "Red", "Salmon",
        /// "Darkblue", "Lightgray" etc. Any other value is read as a hex ARGB number.
        /// </summary>
        /// <param name="c"></param>
        /// <returns></returns>
        public static Color ToColor(string c)
        {
            Color color = System.Drawing.Color.FromName(c);

            if (color.ToArgb() == 0)
                color = Color.FromArgb(Convert.ToInt32(c,16));

            return color;
        }
        #endregion

        #region Object/String to Double Conversion


        /// <summary>
		/// Converts a string to a double without throwing an exception.
		/// </summary>
		/// <param name="s">String to convert.</param>
		/// <returns>0.0 on failure</returns>
		public static double ToDouble(string s)
		{
			return ToDouble(s, 0.0);
		}
		/// <summary>
		/// Converts a string to a double without throwing an exception.
		/// </summary>
		/// <param name="s">String to convert.</param>
		/// <param name="defaultValue">Default to use when the conversion fails.</param>
		/// <returns>defaultValue on failure</returns>
		public static double ToDouble(string s, double defaultValue)
		{
            // *** Must be 0 empty as number
            if ((s + string.Empty).Length == 0)
                return defaultValue;

            try
            {
                return double.Parse(s, NumberStyles.Any);
            }
            catch
            {
                return defaultValue;
            }

		}
		#endregion

		#region Object/String to Bool Conversion

		/// <summary>
		/// Converts a string to a boolean without throwing an exception.
		/// *** Default to true if null/empty!! ***
		/// </summary>
		/// <param name="o">Object to convert - Boolean Expected</param>
		/// <returns>true on failure</returns>
		public static bool ToBool(object o)
		{
			if (o == DBNull.Value)
				return true;

			return ToBool(Convert.ToString(o), true);
		}

        /// <summary>
        /// Converts an integer into a bool
        /// </summary>
        /// <param name="value">integer to convert to a bool</param>
        /// <returns>bool</returns>
        public static bool ToBool(int value)
        {
            return Convert.ToBoolean(value);
        }

		/// <summary>
		/// Converts a string to a boolean without throwing an exception.
		/// Strings recognized are: "True", "true", "False", "false", 
		/// "t", "yes", "y", "f", "no", "n" and integers.
		/// *** Default to true if Null/empty*** 
		/// </summary>
		/// <param name="s">String to convert to a boolean</param>
		/// <returns>true on failure</returns>
		public static bool ToBool(string s)
		{
			return ToBool(s, true);
		}



		/// <summary>
		/// Converts a string to a boolean without throwing an exception.
		/// </summary>
		/// <param name="o">Object to convert to a Boolean</param>
		/// <param name="defaultValue">Default value to return when the string can't be converted</param>
		/// <returns></returns>
		public static bool ToBool(object o, bool defaultValue)
		{
			if (o == DBNull.Value)
				return defaultValue;

			return ToBool(Convert.ToString(o), defaultValue);
		}
		/// <summary>
		/// Converts a string to a boolean without throwing an exception.
		/// Strings recognized are: "True", "true", "False", "false", 
		/// "t", "yes", "y", "f", "no", "n" and integers.
		/// </summary>
		/// <param name="s">String to convert to a Boolean</param>
		/// <param name="defaultValue">Default value to return when the string can't be converted</param>
		/// <returns></returns>
		public static bool ToBool(string s, bool defaultValue)
		{
			if (string.IsNullOrEmpty(s))
				return defaultValue;
			
			int val;
			if (int.TryParse(s, out val))
				return val != 0;

			if (String.Compare(s, "yes", true) == 0 || String.Compare(s, "y", true) == 0 || String.Compare(s, "t", true) == 0)
				return true;
			if (String.Compare(s, "no", true) == 0 || String.Compare(s, "n", true) == 0 || String.Compare(s, "f", true) == 0)
				return false;

			try
			{
				return bool.Parse(s);
			}
			catch
			{
				return defaultValue;
			}
		}
		#endregion

		#region  Object/String to Int Conversion

		/// <summary>
		/// Converts an object to an integer without throwing an exception.
		/// </summary>
		/// <param name="s">Object to convert.</param>
		/// <returns>0 on failure</returns>
		public static int ToInt(object s)
		{
			if (s == null || s == DBNull.Value)
				return 0;
			return ToInt(s.ToString(), 0);
		}

        /// <summary>
        /// Converts an object to a nullable int or returns null
        /// </summary>
        /// <param name="s"></param>
        /// <returns></returns>
        public static int? ToNullableInt(object s){
            if (s == null || s == DBNull.Value)
                return null;
            return new int?(ToInt(s.ToString(), 0));
        }


        /// <summary>
        /// Converts an object to an int value or returns the provided default value
        /// </summary>
        /// <param name="s"></param>
        /// <param name="defaultValue"></param>
        /// <returns></returns>
        public static int ToInt(object s, int defaultValue)
        {
            if (s == null || s == DBNull.Value)
                return defaultValue;
            return ToInt(s.ToString(), defaultValue);
        }

        /// <summary>
		/// Converts a string to an integer without throwing an exception.
		/// </summary>
		/// <param name="s">String to convert.</param>
		/// <returns>0 on failure</returns>
		public static int ToInt(string s)
		{
			return ToInt(s, 0);
		}

		/// <summary>
		/// Converts a string to an integer without throwing an exception.
		/// </summary>
		/// <param name="s">String to convert.</param>
		/// <param name="defaultValue">Default value returned when the string can't be converted</param>
		/// <returns>defaultValue on failure</returns>
		public static int ToInt(string s, int defaultValue)
		{
			int result = defaultValue;

            // *** Must be 0 empty as number
            if ((s + string.Empty).Length == 0)
                return defaultValue;

            try
            {
                result = int.Parse(s, NumberStyles.Any);
            }
            catch
            {
                result = defaultValue;
            }

            return result;
		}
		#endregion

		#region  Object/String to Long Conversion

		/// <summary>
		/// Converts a string to a 64 bit integer (long) without throwing an exception.
		/// </summary>
		/// <param name="s">String to convert.</param>
		/// <returns>0 on failure</returns>
		public static long ToLong(string s)
		{
			return ToLong(s, 0);
		}

		/// <summary>
		/// Converts a string to a 64 bit (long) integer without throwing an exception.
		/// </summary>
		/// <param name="s">String to convert.</param>
		/// <param name="defaultValue">Default value returned when the string can't be converted</param>
		/// <returns>defaultValue on failure</returns>
		public static long ToLong(string s, long defaultValue)
		{
			long result = defaultValue;

            // *** Must be 0 empty as number
            if ((s + string.Empty).Length == 0)
                return defaultValue;

            try
            {
                result = long.Parse(s, NumberStyles.Any);
            }
            catch
            {
                result = defaultValue;
            }

            return result;
		}
		#endregion
	}
}
