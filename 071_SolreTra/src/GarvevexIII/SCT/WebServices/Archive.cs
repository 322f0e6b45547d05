/*
 * Defines a SOAP header type whose only content is a public Name field.
 */
using System.Web.Services.Protocols;
namespace SolreTra.GarvevexIII.SCT.WebServices{
	public class Archive:SoapHeader{

		public string Name;
	}
}
