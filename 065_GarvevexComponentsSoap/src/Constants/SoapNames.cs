/*
 * Local names for SOAP envelope parts, the children of both the 1.1 and the 1.2 fault layouts,
 * common prefixes, and the action header name. Most entries are plain strings that callers join to
 * a namespace.
 */
using System;
using System.Xml.Linq;

namespace Garvevex.Components.Soap.Constants
{
  public static class SoapNames
  {
    public static String EncodingStyleAttribute{
      get;
    } = "encodingStyle";

    public static String EnvelopeElement{
      get;
    } = "Envelope";

    public static String HeaderElement{
      get;
    } = "Header";

    public static String BodyElement{
      get;
    } = "Body";

    public static String FaultElement{
      get;
    } = "Fault";

    /// <summary>
    /// FaultName is a full XName built with SoapValues.EnvelopeNamespaceUri, so SoapFault.TryCreate
    /// matches only a Fault element in that namespace.
    /// </summary>
    public static XName FaultName{
      get;
    } = XName.Get("Fault", SoapValues.EnvelopeNamespaceUri);

    public static String Version11FaultCodeElement{
      get;
    } = "faultcode";

    public static String Version11FaultStringElement{
      get;
    } = "faultstring";

    public static String Version11FaultActorElement{
      get;
    } = "faultactor";

    public static String Version11FaultDetailElement{
      get;
    } = "detail";

    /// <summary>
    /// SoapFault.TryCreate matches the 1.2 names by local name only. Finding any Code element is
    /// what selects the 1.2 layout there.
    /// </summary>
    public static String Version12FaultCodeElement{
      get;
    } = "Code";

    public static String Version12FaultCodeValueElement{
      get;
    } = "Value";

    public static String Version12FaultCodeSubcodeElement{
      get;
    } = "Subcode";

    public static String Version12FaultReasonElement{
      get;
    } = "Reason";

    public static String Version12FaultDetailElement{
      get;
    } = "Detail";

    public static String Version12FaultNodeElement{
      get;
    } = "Node";

    public static String Version12FaultRoleElement{
      get;
    } = "Role";

    public static String EnvelopeNamespacePrefix{
      get;
    } = "SOAP-ENV";

    public static String SchemaNamespacePrefix{
      get;
    } = "xsd";

    public static String SchemaInstanceNamespacePrefix{
      get;
    } = "xsi";

    public static String ActionRequestHeader{
      get;
    } = "SOAPAction";
  }

}
