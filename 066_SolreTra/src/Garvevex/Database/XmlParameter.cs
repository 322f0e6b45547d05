/*
 * Serializes a dictionary or a sequence into an XML string, with one child element per entry under
 * a root element. The entry data goes into attributes whose names are fixed in the first overload
 * and chosen by the caller in the other two.
 */
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Xml;

namespace SolreTra.Garvevex.Database
{
    public static class XmlParameter
    {
        public static string ToXml(IDictionary<string, string> xmlFilter)
        {
            var xmlString = new System.Text.StringBuilder();
            var settings = new XmlWriterSettings();
            settings.OmitXmlDeclaration = true;
            settings.ConformanceLevel = ConformanceLevel.Fragment;
            using (var writer = XmlWriter.Create(xmlString, settings))
            {
                // The root element is not closed explicitly here; disposing the writer at the end
                // of the using block closes it.
                writer.WriteStartElement("root");

                foreach (var key in xmlFilter.Keys)
                {
                    writer.WriteStartElement("parameter");
                    writer.WriteAttributeString("key", key);
                    writer.WriteAttributeString("value", xmlFilter[key]);
                    writer.WriteEndElement();
                }
            }
            // The builder is read only after the using block, once disposing has flushed the
            // writer into it.
            return xmlString.ToString();
        }

        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods")]
        public static string ToXml<T>(IEnumerable<T> references, string element, string attribute)
        {
            var xmlString = new System.Text.StringBuilder();
            // Default settings are used here, so unlike the first overload the output starts with
            // an XML declaration.
            using (var writer = XmlWriter.Create(xmlString))
            {
                writer.WriteStartElement("root");

                foreach (var reference in references)
                {
                    writer.WriteStartElement(element);
                    // Each item becomes its own element holding the item's ToString in the given
                    // attribute; a null item throws when ToString is called on it.
                    writer.WriteAttributeString(attribute, reference.ToString());
                    writer.WriteEndElement();
                }

                writer.WriteEndElement();
            }

            return xmlString.ToString();
        }

        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods")]
        public static string ToXml<T1,T2>(Dictionary<T1,T2> references, string element, string attributeKey, string attributeValue)
        {
            var xmlString = new System.Text.StringBuilder();
            using (var writer = XmlWriter.Create(xmlString))
            {
                writer.WriteStartElement("root");

                foreach (var reference in references)
                {
                    writer.WriteStartElement(element);
                    // Key and value each go through ToString, and entries are written in the
                    // dictionary's enumeration order.
                    writer.WriteAttributeString(attributeKey, reference.Key.ToString());
                    writer.WriteAttributeString(attributeValue, reference.Value.ToString());
                    writer.WriteEndElement();
                }
                writer.WriteEndElement();
            }
            return xmlString.ToString();
        }
    }
}
