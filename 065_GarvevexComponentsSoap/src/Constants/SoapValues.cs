/*
 * Fixed values for SOAP messages: the encoding style and envelope namespace URIs, the XML Schema
 * namespaces, the text/xml media type, and settings for the XML declaration.
 */
using System;

namespace Garvevex.Components.Soap.Constants
{
  public static class SoapValues
  {
    /// <summary>
    /// This shares its name with SoapNames.EncodingStyleAttribute. That member is the attribute
    /// name, and this one is its value.
    /// </summary>
    public static String EncodingStyleAttribute{
      get;
    } = "http://schemas.xmlsoap.org/soap/encoding/";

    public static String EnvelopeNamespaceUri{
      get;
    } = "http://schemas.xmlsoap.org/soap/envelope/";

    public static String SchemaNamespaceUri{
      get;
    } = "http://www.w3.org/2001/XMLSchema";

    public static String SchemaInstanceNamespaceUri{
      get;
    } = "http://www.w3.org/2001/XMLSchema-instance";

    public static String TextXmlMediaType{
      get;
    } = "text/xml";

    public static String XmlStandaloneNo{
      get;
    } = "no";

    public static String XmlVersion10{
      get;
    } = "1.0";
  }
}
