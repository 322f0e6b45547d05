using System.Xml;

namespace SolreTra.GarvevexIII
{
    /// <summary>
    /// Provides a means of encapsulating valid XML data inside another XmlDocument, in such a away that the inner data
    /// is not altered if the XmlDocument is saved or serialized for other processes (such as the DCSProxy).
    /// </summary>
    /// <remarks>
    /// Since AltaView does not actually use an XmlDocument, rather it uses XmlNodes that belong to an XmlDocument (inconsistently),
    /// there is some overhead to use the XmlCarrierNode.  In AltaView, an XmlDocument uses XmlElements to represent element
    /// nodes, and XmlElements require that a "Loader" be provided access to the XmlDocument.  For carrier nodes, it makes more
    /// sense to use an XmlElement instead of an XmlNode because we can enforce node type, thereby simplifying compatibility with
    /// some parsers etc.  However this also creates additional overhead because we now have to create a dummy document in order
    /// to create our carrier node.
    /// </remarks>
    public class XmlCarrierNode : XmlElement
    {
        /// <summary>
        /// The payload is held as text under a fixed placeholder element name and is written out
        /// verbatim, unescaped.
        /// </summary>
        public XmlCarrierNode(string xmlPayload, XmlDocument doc) : base(null, "ImASpecialXmlTextCarrierNode", null, doc)
        {
            this.InnerText = xmlPayload;
        }

        /// <summary>
        /// Returns the payload itself instead of an element tag, so the surrounding XML shows the
        /// raw inner markup.
        /// </summary>
        public override string OuterXml => this.InnerText;

        public override void WriteTo(XmlWriter w)
        {
            // WriteRaw bypasses escaping, so the payload must already be well-formed XML or the
            // output will be broken.
            w.WriteRaw(this.InnerText);
        }

        public static XmlNode CreateCarrierNode(string xmlPayload)
        {
            // An XmlElement needs an owning document. The dummy document exists only to create the
            // carrier and act as its root.
            XmlDocument dummy = new XmlDocument();
            XmlElement carrier = new XmlCarrierNode(xmlPayload, dummy);
            dummy.AppendChild(carrier);
            return dummy.DocumentElement;
        }
    }
}
