/*
 * Declares a SOAP header type that carries a single public Name string.
 */
using System.Web.Services;
using System.Web.Services.Protocols;
using System.Xml.Serialization;
using SolreTra.GarvevexIII.CoreXmlDatatypes;

namespace SolreTra.GarvevexIII.WebServices
{
    public class Archive : SoapHeader
    {
        public string Name;
    }
}
