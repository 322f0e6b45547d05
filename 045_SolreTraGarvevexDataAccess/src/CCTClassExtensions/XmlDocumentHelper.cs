using System.Xml;

namespace SolreTra.Garvevex.DataAccess.CCTClassExtensions
{
    public static class XmlDocumentHelper
    {
        // This method will create a XmlElement from a XmlDocument with a given name and namespace.
        public static XmlElement CreateXmlElement(XmlDocument doc, string name, string namespaceUri)
        {
            // A null prefix gives an unprefixed element in namespaceUri.
            return doc.CreateElement(null, name, namespaceUri);
        }

        // This method will create a XmlElement chain, using the passed in XmlDocument, name/namespace pairs and value.
        // The last element in the chain will have its inner text set to lastValue.  Each element
        // in the chain will be appended to its parent.
        public static XmlElement CreateXmlElementChain(
            XmlDocument doc, string lastValue, string namespaceUri, params string[] names)
        {
            XmlElement element = null;

            // Built from the innermost name outward so that each new element wraps the one made
            // before it.
            for (int x = names.Length - 1; x >= 0; x--)
            {
                XmlElement child = CreateXmlElement(doc, names[x], namespaceUri);

                if (element != null)
                {
                    child.AppendChild(element);
                }
                else if (lastValue != null)
                {
                    // Only the innermost element gets text; a null lastValue leaves it empty.
                    child.InnerText = lastValue;
                }

                element = child;
            }

            return element;
        }
    }
}
