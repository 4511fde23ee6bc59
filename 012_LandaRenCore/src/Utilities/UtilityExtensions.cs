/*
 * Adds extension methods for directories, for building TimeSpan values from integers, for reading
 * data records with null and column checks, and for converting between LINQ to XML and DOM nodes.
 * The methods hold no shared state and can be called independently.
 */
using System;
using System.Data;
using System.IO;
using System.Xml;
using System.Xml.Linq;

namespace LandaRen.Core.Utilities
{
    public static class UtilityExtensions
    {
        public static DirectoryInfo EnsureDirectoryExists(this DirectoryInfo directory)
        {
            if (!directory.Exists)
            {
                directory.Create();
            }

            return directory;
        }

        /// <summary>
        /// Exceptions from CreateDirectory are not caught. The returned value is a fresh existence
        /// check taken after the create attempt.
        /// </summary>
        public static Boolean TryCreateDirectory(this String directory)
        {
            if (!Directory.Exists(directory))
            {
                Directory.CreateDirectory(directory);
            }

            return Directory.Exists(directory);
        }

        /// <summary>
        /// Each integer builder passes the value through the matching TimeSpan constructor, so
        /// 90.Minutes() is 1 hour 30 minutes.
        /// </summary>
        public static TimeSpan Minutes(this Int32 time)
        {
            return new TimeSpan(0, time, 0);
        }

        public static TimeSpan Seconds(this Int32 time)
        {
            return new TimeSpan(0, 0, time);
        }

        public static TimeSpan Hours(this Int32 time)
        {
            return new TimeSpan(time, 0, 0);
        }

        public static TimeSpan Days(this Int32 time)
        {
            return new TimeSpan(time, 0, 0, 0);
        }

        public static DateTime Ago(this TimeSpan time)
        {
            // Uses local time, so 5.Minutes().Ago() is five minutes before the local clock.
            return DateTime.Now - time;
        }

        public static string SafeGetString(this IDataReader reader, string columnName)
        {
            // Both a missing column and a database null give null. A non-string column value still
            // makes GetString throw.
            if (HasColumn(reader, columnName))
            {
                int ordinal = reader.GetOrdinal(columnName);
                if (reader.IsDBNull(ordinal))
                    return null;
                return reader.GetString(ordinal);
            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// The column's value as text; an empty string for a database null.
        /// </summary>
        public static string ToString(this IDataRecord dr, string columnName)
        {
            return Convert.ToString(dr[columnName]);
        }

        public static bool HasColumn(this IDataRecord dr, string columnName)
        {
            for (int i = 0; i < dr.FieldCount; i++)
            {
                // Names are compared without regard to case, in a linear scan over every field.
                if (dr.GetName(i).Equals(columnName, StringComparison.InvariantCultureIgnoreCase))
                    return true;
            }
            return false;
        }

        public static DateTime? SafeGetDate(this IDataReader reader, string columnName)
        {
            // There is no HasColumn check here, unlike SafeGetString, so a missing column is left
            // to GetOrdinal to handle.
            int ordinal = reader.GetOrdinal(columnName);
            if (reader.IsDBNull(ordinal))
                return null;

            return reader.GetDateTime(ordinal);
        }

        public static XElement GetXElement(this XmlNode node)
        {
            XDocument xDoc = new XDocument();
            using (XmlWriter xmlWriter = xDoc.CreateWriter())
            {
                node.WriteTo(xmlWriter);
            }
            // The node is written into a new document, and its root element is returned.
            return xDoc.Root;
        }

        public static XmlNode GetXmlNode(this XElement element)
        {
            using (XmlReader xmlReader = element.CreateReader())
            {
                XmlDocument xmlDoc = new XmlDocument();
                xmlDoc.Load(xmlReader);
                // Returns the whole XmlDocument, which is itself an XmlNode, so the element is
                // reached through its DocumentElement.
                return xmlDoc;
            }
        }
    }
}
