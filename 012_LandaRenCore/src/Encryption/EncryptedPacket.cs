using System.IO;
using System.Xml.Serialization;

namespace LandaRen.Core.Encryption
{
    /// <summary>
    /// This class is used to package all the parts of a message after encryption.
    /// It acts as a tiny DTO (Data Transfer Object) for messages encrypted using the
    /// <see cref="HybridEncryption"/> class. It can be serialized to XML or generated from
    /// an XML string.
    /// </summary>
    public class EncryptedPacket
    {
        public byte[] EncryptedSessionKey { get; set; }
        public byte[] EncryptedData { get; set; }
        public byte[] Iv { get; set; }
        public byte[] Hmac { get; set; }
        public byte[] Signature { get; set; }

        /// <summary>
        /// This method serializes the current instance to an XML string
        /// </summary>
        /// <returns></returns>
        public string ToXml()
        {
            string retVal = null;
            // XmlSerializer writes byte[] properties as base64 elements; a null property is left
            // out and comes back as null.
            XmlSerializer ser = new XmlSerializer(typeof(EncryptedPacket));
            using (StringWriter tw = new StringWriter())
            {
                using (var writer = System.Xml.XmlWriter.Create(tw))
                {
                    ser.Serialize(writer, this);
                    // The text is read while the XmlWriter is still open, so it may be missing
                    // content still buffered in the writer.
                    retVal = tw.ToString();
                }
            }
            return retVal;
        }

        /// <summary>
        /// This static method deserializes an XML string into an object (of type
        /// <see cref="EncryptedPacket"/>)
        /// </summary>
        /// <param name="xml"></param>
        /// <returns></returns>
        public static EncryptedPacket FromXml(string xml)
        {
            EncryptedPacket retVal = null;
            XmlSerializer ser = new
                XmlSerializer(typeof(EncryptedPacket));
            // The whole string must be a document with an EncryptedPacket root; malformed XML
            // throws InvalidOperationException. A null xml throws in the StringReader constructor.
            using (StringReader sr = new StringReader(xml))
            {
                using (var reader = System.Xml.XmlReader.Create(sr))
                {
                    retVal = (EncryptedPacket)ser.Deserialize(reader);
                }
            }
            return retVal;
        }

    }

}
