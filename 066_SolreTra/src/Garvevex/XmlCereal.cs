/*
 * Converts objects to and from XML with XmlSerializer, reading from a string or a DOM node and
 * writing to a string or to the root element of a new document. Each call builds its own
 * serializer for typeof(T), so T must be a type XmlSerializer can map.
 */
using System.IO;
using System.Xml;
using System.Xml.Serialization;

namespace SolreTra.Garvevex
{
    /// <summary>
    /// XML (de)serialization of the XML data classes through XmlSerializer.
    /// </summary>
    public static class XmlCereal
    {
        public static T Deserialize<T>(string xml)
        {
            using (var reader = new StringReader(xml))
            {
                return (T)new XmlSerializer(typeof(T)).Deserialize(reader);
            }
        }

        public static T Deserialize<T>(XmlNode node)
        {
            using (var reader = new XmlNodeReader(node))
            {
                return (T)new XmlSerializer(typeof(T)).Deserialize(reader);
            }
        }

        public static string SerializeToString<T>(T value)
        {
            using (var writer = new StringWriter())
            {
                new XmlSerializer(typeof(T)).Serialize(writer, value);
                return writer.ToString();
            }
        }

        public static XmlNode SerializeToXmlNode<T>(T value)
        {
            var doc = new XmlDocument();
            // The navigator's writer appends into the empty document, and the root becomes
            // DocumentElement only once the writer is disposed, which is why the return comes
            // after the using block.
            using (XmlWriter writer = doc.CreateNavigator().AppendChild())
            {
                new XmlSerializer(typeof(T)).Serialize(writer, value);
            }
            return doc.DocumentElement;
        }
    }
}
