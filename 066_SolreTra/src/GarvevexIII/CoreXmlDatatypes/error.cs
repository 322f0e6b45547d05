/*
 * Represents an error with a numeric code and display text. It can be read from XML through
 * XmlSerializer or ReadXml, and converted to and from BACnet application-tagged values. The
 * constructors turn null arguments into empty strings, and Equals and GetHashCode compare both
 * fields.
 */
using System;
using System.Globalization;
using System.Xml;
using System.Xml.Serialization;
using SolreTra.Garvevex;
using SolreTra.Garvevex.BACnet;
using SolreTra.GarvevexIII.Constants;


namespace SolreTra.GarvevexIII.CoreXmlDatatypes
{
    [XmlTypeAttribute(Namespace = "http://solretra.com/GarvevexIII/2002/3/Core")]
    [XmlRootAttribute(Namespace = "http://solretra.com/GarvevexIII/2002/3/Core", IsNullable = false)]
    public class error
    {
        [XmlAttributeAttribute(DataType = "integer")]
        public string code;

        [XmlTextAttribute()]
        public string Value;

        public error(){
            this.code = string.Empty;
            this.Value = string.Empty;
        }

        public error(string code, string Value)
        {
            this.code = code == null ? string.Empty : code;
            this.Value = Value == null ? string.Empty : Value;
        }

        public error(Status code, string Value)
        {
            // Stores the status as its decimal number, so a Status with value 5 becomes "5". The
            // invariant culture keeps that text the same in every locale.
            this.code = ((ushort)code).ToString(CultureInfo.InvariantCulture);
            this.Value = Value == null ? string.Empty : Value;
        }

        public override bool Equals(object obj)
        {
            if (obj == null || this.GetType() != obj.GetType())
                return false;
            error other = (error)obj;

            return this.code == other.code && this.Value == other.Value;
        }

        public override int GetHashCode()
        {
            // Combines the two fields' hashes with fixed weights and skips a null field, so errors
            // equal under Equals give equal hashes.
            int code = 7;
            if (this.code != null)
                code += 11 * this.code.GetHashCode();
            if (this.Value != null)
                code += 5 * this.Value.GetHashCode();

            return code;
        }

        public void ReadXml(XmlReader reader)
        {
            reader.MoveToContent();
            this.code = reader.GetAttribute("code");
            // Captured before ReadStartElement moves past the start tag. An empty <error/> has no
            // end tag, so Value becomes null and ReadEndElement is skipped.
            bool isEmptyElement = reader.IsEmptyElement;
            reader.ReadStartElement("error");
            if (isEmptyElement)
            {
                this.Value = null;
            }
            else
            {
                this.Value = reader.ReadString();
                reader.ReadEndElement();
            }
        }

        public void Encode(BACnetWriter writer)
        {
            // code must parse as a ushort. The empty code left by the parameterless constructor,
            // or a null code after ReadXml found no code attribute, makes ushort.Parse throw.
            writer.WriteEnumAP(ushort.Parse(this.code));
            writer.WriteStringAP(this.Value);
        }

        public static error Decode(BACnetReader reader)
        {
            ushort codeNumber = reader.ReadEnum16AP();
            string displayText = reader.ReadStringAP();
            return new error(codeNumber.ToString(CultureInfo.InvariantCulture), displayText);
        }

        public Status Status
        {
            get { return Enumeration.Parse<Status, ushort>(this.code, ushort.Parse, Status.OK); }
        }

        public String Text
        {
            get { return this.Value == null ? string.Empty : this.Value; }
        }
    }
}
