/*
 * Parses a property XML string into a list of type and value pairs when the bag is constructed.
 * Each property element directly under a propertyBag root becomes one item, in document order,
 * holding its type attribute and its inner text. The string is read only once, so a changed value
 * needs a new bag.
 */
using System.Collections.Generic;
using System.Xml;

namespace LandaRen.Core.Transactions {
    public class TransactionEventPropertyBag {
        public TransactionEventPropertyBag(string propertyBagXML) {
            this.Properties = new List<TransactionEventPropertyBagItem>();
            this.DeserializePropertyBag(propertyBagXML);
        }

        public List<TransactionEventPropertyBagItem> Properties { get; private set; }

        private void DeserializePropertyBag(string propertybagxml) {
            const string xPAth = "/propertyBag/property";
            var document = new XmlDocument();
            // Stops the document from resolving external resources, such as DTDs, while it loads.
            document.XmlResolver = null;
            document.LoadXml(propertybagxml);

            foreach (XmlNode node in document.SelectNodes(xPAth)) {
                var propertyValue = node.InnerText;
                // A property element with no type attribute makes this indexer return null, so
                // reading Value throws and the whole bag fails.
                var propertyType = node.Attributes["type"].Value;

                this.Properties.Add(new TransactionEventPropertyBagItem(propertyType, propertyValue));
            }
        }
    }

    public class TransactionEventPropertyBagItem {
        public TransactionEventPropertyBagItem(string propertyType, string propertyValue) {
            this.PropertyType = propertyType;
            this.PropertyValue = propertyValue;
        }

        public string PropertyType { get; set; }
        public string PropertyValue { get; set; }
    }
}
