/*
 * Holds four values of a status reply as public fields and converts the object to and from XML
 * text with XmlSerializer. ToString and FromString are inverses for the plain form. ToResultString
 * wraps the same XML in a result element. The two node methods load either text into a fresh
 * XmlDocument and return its root.
 */
using System.IO;
using System.Xml;
using System.Xml.Serialization;
using SolreTra.Garvevex.BACnet;

namespace SolreTra.GarvevexIII.Security.Radius
{
    [XmlType(Namespace="http://solretra.com/GarvevexIII/WebServices/Security")]
    [XmlRoot(Namespace="http://solretra.com/GarvevexIII/WebServices/Security", IsNullable=false)]
    public class GetRadiusFeatureStatusResponse
    {
        [XmlElement]
        public string RadiusAuthenticationStatus;

        [XmlElement]
        public TimeStamp GetCurrentTimeResult;

        [XmlElement]
        public string GetExponent;

        [XmlElement]
        public string GetModulus;

        public override string ToString()
        {
            XmlSerializer serializer = new XmlSerializer(typeof(GetRadiusFeatureStatusResponse));
            StringWriter sw = new StringWriter();
            XmlTextWriter xsw = new XmlTextWriter(sw);
            // WriteRaw with an empty string writes nothing.
            xsw.WriteRaw("");
            serializer.Serialize(xsw, this);

            xsw.Close();
            // Closing the StringWriter keeps its buffer, so the ToString call after it still
            // returns the written text.
            sw.Close();
            return sw.ToString();
        }

        /// <summary>
        /// The serializer throws InvalidOperationException when the text is not a matching
        /// document.
        /// </summary>
        public static GetRadiusFeatureStatusResponse FromString(string xml)
        {
            XmlSerializer serializer = new XmlSerializer(typeof(GetRadiusFeatureStatusResponse));
            StringReader sr = new StringReader(xml);
            GetRadiusFeatureStatusResponse response = (GetRadiusFeatureStatusResponse)serializer.Deserialize(sr);
            sr.Close();
            return response;
        }

        public XmlNode ToXmlNode()
        {
            var doc = new XmlDocument();
            doc.LoadXml(ToString());
            // The returned node belongs to a new XmlDocument, so it must be passed through
            // ImportNode before it can be inserted into another document.
            return doc.DocumentElement;
        }

        public XmlNode ToResultXmlNode()
        {
            var doc = new XmlDocument();
            doc.LoadXml(ToResultString());
            return doc.DocumentElement;
        }

        public string ToResultString()
        {
            XmlSerializer serializer = new XmlSerializer(typeof(GetRadiusFeatureStatusResponse));
            StringWriter sw = new StringWriter();
            XmlTextWriter xsw = new XmlTextWriter(sw);
            // The result element is opened before the serializer writes and closed after it, so
            // the response becomes its only child.
            xsw.WriteStartElement("result");
            serializer.Serialize(xsw, this);
            xsw.WriteEndElement();

            xsw.Close();
            sw.Close();
            return sw.ToString();
        }
    }
}
