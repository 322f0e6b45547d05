using System;
using System.IO;
using System.Web.Services.Protocols;
using System.Xml;
using System.Xml.Serialization;
using SolreTra.GarvevexIII.WebReferences;
using SolreTra.GarvevexIII.Security;
using SolreTra.GarvevexIII.CoreXmlDatatypes;
using SolreTra.Garvevex;
using SolreTra.Garvevex.Logging;

namespace SolreTra.GarvevexIII
{
    /// <summary>
    /// Utility Functions for the web services
    /// </summary>
    public class UtilityFunctions
    {
        /// <summary>
        /// Wrapper around XmlSerializer.Deserialize to prevent the security vunerability associated with that method
        /// </summary>
        /// <param name="xml">The XML string to deserialize</param>
        /// <param name="type">The type of the object into which the XML should be deserialized</param>
        /// <returns>The deserialized object</returns>
        public static object Deserialize(string xml, Type type)
        {
            // The XmlSerializer(Type) constructor reuses its generated serializer across calls, so
            // building one on every call is cheap.
            XmlSerializer serializer = new XmlSerializer(type);

            // The string is parsed as element content, through this context, and not as a
            // standalone document.
            NameTable nt = new NameTable();
            //Create an XmlNamespaceManager for resolving namespaces.
            XmlNamespaceManager nsmgr = new XmlNamespaceManager(nt);
            //Create the XmlParserContext.
            XmlParserContext context = new XmlParserContext(nt, nsmgr, "en", XmlSpace.Default);

            //Create the memory reader
            XmlTextReader reader = new SafeXmlTextReader(xml, XmlNodeType.Element, context);
            //Deserialize  the xml node.
            object obj = serializer.Deserialize(reader);
            reader.Close();
            return obj;
        }

        /// <summary>
        /// Wrapper around XmlSerializer.Deserialize to prevent the security vunerability associated with that method
        /// </summary>
        /// <param name="xml">The XML string to deserialize</param>
        /// <param name="type">The type of the object into which the XML should be deserialized</param>
        /// <param name="rootElementName">The name of the root element; this is subsequently ignored.</param>
        /// <param name="defaultNamespace">The default namespace; this is subsequently ignored.</param>
        /// <returns>The deserialized object</returns>
        public static object Deserialize(string xml, Type type, String rootElementName, String defaultNamespace)
        {
            // The root name and namespace are dropped. The type's own XML attributes decide both.
            return Deserialize(xml, type);
        }

        /// <summary>
        /// Serializes the object into an Xml
        /// </summary>
        /// <param name="obj">Instance of the object to serialize</param>
        /// <param name="type">Type of the object</param>
        /// <returns>Serialized object </returns>
        public static XmlNode SerializeToXmlNode(Object obj, Type type)
        {
            // The object is serialized to text first and then parsed back into a DOM.
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(SerializeToString(obj, type));
            // The returned element still belongs to this document.
            return doc.DocumentElement;
        }

        /// <summary>
        /// Serializes the object into an Xml string
        /// </summary>
        /// <param name="obj">Instance of the object to serialize</param>
        /// <param name="type">Type of the object</param>
        /// <returns>Serialized object </returns>
        public static string SerializeToString(Object obj, Type type)
        {
            XmlSerializer serializer = new XmlSerializer(type);
            StringWriter stringWriter = new StringWriter();
            XmlTextWriter writer = new XmlTextWriter(stringWriter);
            // Writing raw text moves the writer out of its start state, so the serializer does not
            // add an XML declaration.
            writer.WriteRaw("");
            serializer.Serialize(writer, obj);
            writer.Close();
            stringWriter.Close();
            // A StringWriter keeps its text after Close, so it can still be read here.
            return stringWriter.ToString();
        }

        /// <summary>
        /// Serializes the object into an Xml string
        /// </summary>
        /// <param name="obj">Instance of the object to serialize</param>
        /// <param name="type">Type of the object</param>
        /// <param name="rootElementName">The name of the root element; this is subsequently ignored.</param>
        /// <param name="defaultNamespace">The default namespace; this is subsequently ignored.</param>
        /// <returns>Serialized object </returns>
        public static string SerializeToString(Object obj, Type type, String rootElementName, String defaultNamespace)
        {
            // The root name and namespace are ignored here as well.
            return SerializeToString(obj, type);
        }

        /// <summary>
        /// Serializes the object into an Xml string
        /// </summary>
        /// <param name="obj">Instance of the object to serialize</param>
        /// <param name="type">Type of the object</param>
        /// <param name="encoding">The encoding to use with serialization</param>
        /// <returns>Serialized object </returns>
        public static string SerializeToString(Object obj, Type type, System.Text.Encoding encoding)
        {
            XmlSerializer serializer = new XmlSerializer(type);
            using (MemoryStream memoryStream = new MemoryStream())
            {
                // With a stream and an encoding, the writer emits bytes in that encoding, and the
                // declaration names it.
                XmlTextWriter writer = new XmlTextWriter(memoryStream, encoding);
                serializer.Serialize(writer, obj);
                // The bytes are decoded with the same encoding they were written in. Using any
                // other encoding would garble non-ASCII text.
                return new string(encoding.GetChars(memoryStream.ToArray()));
            }
        }

        /// <summary>
        /// Reads one level of Xml from the content of the given string
        /// </summary>
        /// <param name="str">String containing Xml</param>
        /// <returns>The content of the given string with one level of Xml removed</returns>
        public static string ReadInnerXml(String str)
        {
            StringReader stringReader = new StringReader(str);
            XmlReader xr = new SafeXmlTextReader(stringReader);
            // Skips the declaration, whitespace and comments so the reader rests on the first
            // element.
            xr.MoveToContent();
            // Example: "<a><b>1</b></a>" yields "<b>1</b>". The outer tag is dropped and the
            // children are kept as markup.
            string innerContents = xr.ReadInnerXml();
            xr.Close();
            stringReader.Close();
            return innerContents;
        }

        /// <summary>
        /// Current log instance
        /// </summary>
        static ILog log = LogFactory.getInstance();
    }
}
