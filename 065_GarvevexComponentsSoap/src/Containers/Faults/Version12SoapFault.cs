/*
 * Holds the SOAP 1.2 fault fields, trimmed and with null turned into an empty string, plus the
 * attributes and namespace declarations from the SoapContainer base. It writes them back as a
 * Fault element. Code and Subcode share a Code wrapper, while Reason, Detail, Node and Role become
 * direct children.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using Garvevex.Components.Soap.Components;
using Garvevex.Components.Soap.Constants;

namespace Garvevex.Components.Soap.Containers.Faults
{
  public class Version12SoapFault :
    SoapContainer
  {
    public Version12SoapFault(String? code, String? subcode, String? reason, String? detail, String? node, String? role, IEnumerable<XAttribute>? attributes, IEnumerable<SoapNamespace>? namespaces) :
      base(attributes, namespaces)
    {
      Code      = (code    ?? String.Empty).Trim();
      Subcode   = (subcode ?? String.Empty).Trim();
      Reason    = (reason  ?? String.Empty).Trim();
      Detail    = (detail  ?? String.Empty).Trim();
      Node      = (node    ?? String.Empty).Trim();
      Role      = (role    ?? String.Empty).Trim();
    }

    /// <summary>
    /// Short form with only a code and a reason. The subcode, detail, node, role, attributes and
    /// namespaces are all default.
    /// </summary>
    public Version12SoapFault(String? code, String? reason) :
      this(code, default, reason, default, default, default, default, default)
    {
    }

    public String Code{
      get;
    }

    public String Subcode{
      get;
    }

    public String Reason{
      get;
    }

    public String Detail{
      get;
    }

    public String Node{
      get;
    }

    public String Role{
      get;
    }

    /// <summary>
    /// Reason, Detail, Node and Role are emitted when non-blank. The Code wrapper is inserted
    /// first, so it precedes them in the output.
    /// </summary>
    public XElement ToXml(XNamespace ns)
    {
      // A null namespace is refused because every element name and every requalified attribute
      // name is built from it.
      if(ns == default(XNamespace))
        throw new SoapException(SoapErrors.EmptyNamespace);

      var fault = new XElement(ns + SoapNames.FaultElement);
      if(Namespaces.Any())
        fault.Add(Namespaces.Select((xns) => new XAttribute(XNamespace.Xmlns + xns.Prefix.LocalName, xns.Uri)));

      // Attributes without a namespace are re-created in ns, and attributes that already have one
      // are added as they are.
      foreach(var attribute in Attributes)
        fault.Add(attribute.Name.Namespace == XNamespace.None ?
          new XAttribute(ns + attribute.Name.LocalName, attribute.Value) :
          attribute
        );

      if (!String.IsNullOrWhiteSpace(Reason))
        fault.Add(new XElement(ns + SoapNames.Version12FaultReasonElement, Reason));

      if (!String.IsNullOrWhiteSpace(Detail))
        fault.Add(new XElement(ns + SoapNames.Version12FaultDetailElement, Detail));

      if (!String.IsNullOrWhiteSpace(Node))
        fault.Add(new XElement(ns + SoapNames.Version12FaultNodeElement, Node));

      if (!String.IsNullOrWhiteSpace(Role))
        fault.Add(new XElement(ns + SoapNames.Version12FaultRoleElement, Role));

      // With neither a code nor a subcode, no Code wrapper is written. Otherwise Value and Subcode
      // go inside it in that order; for example, code Sender with subcode Busy gives a Code
      // holding Value Sender, then Subcode Busy. Subcode holds plain text here, with no nested
      // Value.
      if(String.IsNullOrWhiteSpace(Code) && String.IsNullOrWhiteSpace(Subcode))
        return fault;

      var faultCode = new XElement(ns + SoapNames.Version12FaultCodeElement);
      if(!String.IsNullOrWhiteSpace(Code))
        faultCode.Add(new XElement(ns + SoapNames.Version12FaultCodeValueElement, Code));

      if(!String.IsNullOrWhiteSpace(Subcode))
        faultCode.Add(new XElement(ns + SoapNames.Version12FaultCodeSubcodeElement, Subcode));

      fault.AddFirst(faultCode);

      return fault;
    }
  }
}
