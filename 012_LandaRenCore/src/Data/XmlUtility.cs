/*
 * Static helpers for XML: they read one element's text from an XML file, apply an XSLT file to a
 * document, and write an XmlDocument out as plain or indented text. The helpers share no state,
 * and each call loads its input again.
 */
using System.Linq;
using System.Text;
using System.Xml;
using System.Xml.Linq;
using System.Xml.Xsl;

namespace LandaRen.Core.Data
{
    public class XmlUtility
    {
        /// <summary>
        /// With XmlResolver set to null, no external DTDs or entities are fetched during Load. The
        /// method returns the concatenated text of the first element with a matching tag name,
        /// which can be the root element, or null if none matches.
        /// </summary>
        public static string GetElementValue(string xmlLocation, string elementName)
        {
            XmlDocument doc = new XmlDocument();
            doc.XmlResolver = null;
            doc.Load(xmlLocation);

            XmlNodeList nodeList = doc.GetElementsByTagName(elementName);
            if (nodeList.Count == 0)
            {
                return null;
            }
            return nodeList[0].InnerText;
        }
        /// <summary>
        /// Descendants leaves out the loaded root element itself, and a plain string name matches
        /// only elements in no namespace. So this can miss an element that GetElementValue would
        /// find.
        /// </summary>
        public static string GetLinqElementValue(string xmlLocation, string elementName)
        {
            XElement element = XElement.Load(xmlLocation);
            if (element == null)
            {
                return null;
            }
            XElement match =
                (from XElement node in element.Descendants(elementName)
                 select node).FirstOrDefault();
            return match == null ? null : match.Value;

        }
        /// <summary>
        /// transforms an xml object using an xsl file, 
        /// returns the transformed content as a string.
        /// </summary>
        public static string Transform(XmlDocument xml, string xslPath)
        {
            StringBuilder sb = new StringBuilder();
            using (System.IO.StringWriter sw = new System.IO.StringWriter(sb))
            {
                System.Xml.Xsl.XslCompiledTransform transform = new System.Xml.Xsl.XslCompiledTransform();
                transform.Load(xslPath);
                transform.Transform(xml, null, sw);
            }
            return sb.ToString();
        }

        /// <summary>
        /// Writes the whole document without indentation and returns the collected text.
        /// </summary>
        public static string XmlEncode(XmlDocument doc)
        {
            using (System.IO.StringWriter sw = new System.IO.StringWriter())
            {
                using (XmlTextWriter xtw = new XmlTextWriter(sw))
                {
                    doc.WriteTo(xtw);

                    return sw.ToString();
                }
            }
          
        }
        /// <summary>
        /// LoadXml throws on malformed text, which happens before the XmlException catch in the
        /// overload below.
        /// </summary>
        public static string PrettyPrint(string xml)
        {
            XmlDocument doc = new XmlDocument(); 
            doc.XmlResolver = null;
            doc.LoadXml(xml);
            return PrettyPrint(doc);
        }

        /// <summary>
        /// Writes the indented output as UTF-16 bytes into memory, rewinds, and reads the text
        /// back. An XmlException raised while writing is swallowed and leaves the result as an
        /// empty string.
        /// </summary>
        public static string PrettyPrint(XmlDocument xml)
        {
            string pp = "";
            using (System.IO.MemoryStream ms = new System.IO.MemoryStream())
            {
                using (XmlTextWriter tw = new XmlTextWriter(ms, Encoding.Unicode))
                {
                    try
                    {
                        tw.Formatting = System.Xml.Formatting.Indented;
                        xml.WriteContentTo(tw);
                        tw.Flush();
                        ms.Flush();
                        ms.Position = 0;
                        using (System.IO.StreamReader sr = new System.IO.StreamReader(ms))
                        {
                            pp = sr.ReadToEnd(); 
                        }
                    }
                    catch (XmlException)
                    {
                    }

                    ms.Close();
                    tw.Close();
                    return pp;
                }
            }
        }       
    }
}
