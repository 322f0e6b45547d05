/*
 * Four outcomes, ok, fail, authorization error and unsupported operation, each serialized to XML
 * as its lowercase underscored string.
 */
namespace SolreTra.Garvevex.NC
{
   using System.Xml.Serialization;

   public enum ResultEnum
   {

      /// <remarks/>
      [XmlEnum("ok")]
      Ok,

      /// <remarks/>
      [XmlEnum("fail")]
      Fail,

      /// <remarks/>
      [XmlEnum("authorization_error")]
      AuthorizationError,

      /// <remarks/>
      [XmlEnum("unsupported_operation")]
      UnsupportedOperation,

   }
}
