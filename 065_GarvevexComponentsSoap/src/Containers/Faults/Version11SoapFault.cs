/*
 * Holds the four SOAP 1.1 fault fields, trimmed and with null turned into an empty string,
 * together with the attributes and namespace declarations kept by the SoapContainer base. ToXml
 * writes them back as a Fault element in a namespace chosen by the caller.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using Garvevex.Components.Soap.Components;
using Garvevex.Components.Soap.Constants;

namespace Garvevex.Components.Soap.Containers.Faults
{
  public class Version11SoapFault :
    SoapContainer
  {
    public Version11SoapFault(String? faultCode, String? faultString, String? faultActor, String? detail, IEnumerable<XAttribute>? attributes, IEnumerable<SoapNamespace>? namespaces) :
      base(attributes, namespaces)
    {
      FaultCode = (faultCode ?? String.Empty).Trim();
      FaultString = (faultString ?? String.Empty).Trim();
      FaultActor = (faultActor ?? String.Empty).Trim();
      Detail = (detail ?? String.Empty).Trim();
    }

    /// <summary>
    /// Short form for a fault with only a code and a string. The actor, detail, attributes and
    /// namespaces are all passed as default.
    /// </summary>
    public Version11SoapFault(String? faultCode, String? faultString) :
      this(faultCode, faultString, default, default, default, default)
    {
    }

    public String FaultCode{
      get;
    }

    public String FaultString{
      get;
    }

    public String FaultActor{
      get;
    }

    public String Detail{
      get;
    }

    public XElement ToXml(XNamespace ns)
    {
      if(ns == default(XNamespace))
        throw new SoapException(SoapErrors.EmptyNamespace);

      // Namespace declarations are added first, as xmlns:prefix attributes. Unqualified attributes
      // are moved into ns, while attributes that already have a namespace are added unchanged.
      var fault = new XElement(ns + SoapNames.FaultElement);
      if(Namespaces.Any())
        fault.Add(Namespaces.Select((xns) => new XAttribute(XNamespace.Xmlns + xns.Prefix.LocalName, xns.Uri)));

      foreach(var attribute in Attributes)
        fault.Add(attribute.Name.Namespace == XNamespace.None ?
          new XAttribute(ns + attribute.Name.LocalName, attribute.Value) :
          attribute
        );

      // Children are added in the order faultcode, faultstring, faultactor, detail, and blank ones
      // are left out. A fault whose fields are all blank therefore becomes an empty Fault element.
      if (!String.IsNullOrWhiteSpace(FaultCode))
        fault.Add(new XElement(ns + SoapNames.Version11FaultCodeElement, FaultCode));

      if (!String.IsNullOrWhiteSpace(FaultString))
        fault.Add(new XElement(ns + SoapNames.Version11FaultStringElement, FaultString));

      if (!String.IsNullOrWhiteSpace(FaultActor))
        fault.Add(new XElement(ns + SoapNames.Version11FaultActorElement, FaultActor));

      if (!String.IsNullOrWhiteSpace(Detail))
        fault.Add(new XElement(ns + SoapNames.Version11FaultDetailElement, Detail));

      return fault;
    }
  }
}
