using System.IO;
using System.Runtime.InteropServices;
using System.Xml;

namespace SolreTra.Garvevex
{

    /// <summary>
    /// A wrapper for the XmlTextReader to address the Open Web Application Security Project (OWASP) vulnerability for XXE Injections
    /// </summary>
    public class SafeXmlTextReader : XmlTextReader
    {

        public SafeXmlTextReader()
        {
            // Every constructor calls Secure, so no instance can begin reading with DTD processing
            // allowed.
            this.Secure();
        }

        public SafeXmlTextReader(TextReader textReader)
            : base(textReader)
        {
            this.Secure();
        }

        public SafeXmlTextReader(Stream stream)
            : base(stream)
        {
            this.Secure();
        }

        public SafeXmlTextReader(string str, XmlNodeType xmlNodeType, XmlParserContext xmlParserContext)
            : base(str, xmlNodeType, xmlParserContext)
        {
            this.Secure();
        }

        public SafeXmlTextReader(StreamReader streamReader) : base(streamReader)
        {
            this.Secure();
        }

        public SafeXmlTextReader(StringReader stringReader) : base(stringReader)
        {
            this.Secure();
        }

        /// <summary>
        /// This disables additional processing of XML documents.
        /// </summary>
        private void Secure()
        {
            // Both branches make a document that contains a DTD fail with an XmlException rather
            // than be parsed; Linux sets DtdProcessing, other platforms ProhibitDtd.
            if (RuntimeInformation.IsOSPlatform(OSPlatform.Linux))
            {
                this.DtdProcessing = System.Xml.DtdProcessing.Prohibit;
            }
            else
            {
                this.ProhibitDtd = true;
            }
        }
    }
}
