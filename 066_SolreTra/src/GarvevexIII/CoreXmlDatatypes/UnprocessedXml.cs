/*
 * Carries a fragment of XML as a plain string so that XmlSerializer copies it in and out without
 * interpreting it.
 */
using System;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;

namespace SolreTra.GarvevexIII.CoreXmlDatatypes
{
    public class UnprocessedXml : IXmlSerializable
    {
        public UnprocessedXml() { }
        public UnprocessedXml(XmlNode node)
        {
            Data = node.OuterXml;
        }
        public UnprocessedXml(string data)
        {
            Data = data;
        }

        public override String ToString()
        {
            return Data;
        }

        public void WriteXml(XmlWriter writer)
        {
            // Written without escaping, so Data must itself be well-formed XML for the output to
            // stay valid.
            writer.WriteRaw(Data);
        }

        XmlSchema IXmlSerializable.GetSchema()
        {
            return null;
        }

        public void ReadXml(XmlReader reader)
        {
            // Skips whitespace and other non-content nodes so that ReadOuterXml captures the
            // element itself and moves the reader past it.
            reader.MoveToContent();
            Data = reader.ReadOuterXml();
        }
        public String Data;
    }
}
