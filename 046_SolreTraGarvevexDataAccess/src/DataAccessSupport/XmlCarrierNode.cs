using System;
using System.Xml;

namespace SolreTra.Garvevex.DataAccess.DataAccessSupport
{
   /// <summary>
   /// A special XmlNode class that is used to carry raw Xml inside larger Xml documents.
   /// </summary>
   public class XmlCarrierNode : XmlElement
   {
      /// <summary>
      /// Initializes a new instance of the <see cref="XmlCarrierNode" /> class.
      /// </summary>
      /// <param name="xmlPayload">The XML payload presented as a string.</param>
      /// <param name="doc">The XML document.</param>
      public XmlCarrierNode(String xmlPayload, XmlDocument doc)
          : base(null, "ImASpecialXmlTextCarrierNode", null, doc)
      {
         // The payload is stored as text but is written out raw by WriteTo and OuterXml. Output is
         // well-formed only if the payload is.
         this.InnerText = xmlPayload;
      }

      /// <summary>
      /// Gets or sets the markup representing just the children of this node.
      /// </summary>
      /// <value>
      /// The markup of the children of this node.
      /// </value>
      public override string OuterXml
      {
         get
         {
            // Only the payload is returned, so the element name set in the constructor never
            // appears in serialized output.
            return this.InnerText;
         }
      }

      /// <summary>
      /// Saves the outer XML of this node to the specified XML writer.
      /// </summary>
      /// <param name="w">XML writer.</param>
      public override void WriteTo(XmlWriter w)
      {
         // WriteRaw skips escaping, so a payload "<a/>" is emitted as "<a/>" rather than
         // "&lt;a/&gt;".
         w.WriteRaw(this.InnerText);
      }

      /// <summary>
      /// Creates a carrier node containing the given XML payload.
      /// </summary>
      /// <param name="xmlPayload">The XML payload presented as a string.</param>
      /// <returns>The carrier node containing the given XML payload.</returns>
      public static XmlNode CreateCarrierNode(string xmlPayload)
      {
         // Each call gets its own document, and the carrier becomes that document's root element.
         XmlDocument doc = new XmlDocument();
         XmlElement carrierNode = new XmlCarrierNode(xmlPayload, doc);
         doc.AppendChild(carrierNode);
         return doc.DocumentElement;
      }
   }
}
