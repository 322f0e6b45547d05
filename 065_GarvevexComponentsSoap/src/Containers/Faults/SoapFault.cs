/*
 * Finds the first SOAP Fault element in a response document and flattens it into one object whose
 * properties cover both the 1.1 and the 1.2 fault layouts. TryCreate chooses the layout by looking
 * for a Code descendant and builds a Version11SoapFault or a Version12SoapFault. The private
 * constructor then copies the values from whichever one it receives, and the properties of the
 * other layout stay null. GetDetails turns the filled-in properties into readable lines.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;

namespace Garvevex.Components.Soap.Containers.Faults
{
  public class SoapFault
  {
    /// <summary>
    /// TryCreate passes default for one of the two arguments in both of its branches, so only one
    /// set of properties is filled. The other set stays null.
    /// </summary>
    private SoapFault(Version11SoapFault? version11Fault, Version12SoapFault? version12Fault)
    {
      if(version11Fault != default)
      {
        FaultCode    = version11Fault.FaultCode;
        FaultString  = version11Fault.FaultString;
        FaultActor   = version11Fault.FaultActor;
        FaultDetail  = version11Fault.Detail;
      }

      if(version12Fault == default)
        return;

      Code      = version12Fault.Code;
      Subcode   = version12Fault.Subcode;
      Reason    = version12Fault.Reason;
      Detail    = version12Fault.Detail;
      Node      = version12Fault.Node;
      Role      = version12Fault.Role;
    }

    public String? FaultCode{
      get;
    }

    public String? FaultString{
      get;
    }

    public String? FaultActor{
      get;
    }

    public String? FaultDetail{
      get;
    }

    public String? Code{
      get;
    }

    public String? Subcode{
      get;
    }

    public String? Reason{
      get;
    }

    public String? Detail{
      get;
    }

    public String? Node{
      get;
    }

    public String? Role{
      get;
    }

    /// <summary>
    /// Lines come in a fixed order, 1.1 fields first and then 1.2 fields, and blank fields are
    /// skipped. For example, faultcode soap:Server with faultstring Timeout gives "Fault Code:
    /// soap:Server." and "Fault String: Timeout.". If nothing is set, the list is empty.
    /// </summary>
    public IReadOnlyList<String> GetDetails()
    {
      var results = new List<String>();

      if(!String.IsNullOrWhiteSpace(FaultCode))
        results.Add($"Fault Code: {FaultCode}.");

      if(!String.IsNullOrWhiteSpace(FaultString))
        results.Add($"Fault String: {FaultString}.");

      if(!String.IsNullOrWhiteSpace(FaultActor))
        results.Add($"Fault Actor: {FaultActor}.");

      if(!String.IsNullOrWhiteSpace(FaultDetail))
        results.Add($"Fault Detail: {FaultDetail}.");

      if(!String.IsNullOrWhiteSpace(Code))
        results.Add($"Code: {Code}.");

      if(!String.IsNullOrWhiteSpace(Subcode))
        results.Add($"Subcode: {Subcode}.");

      if(!String.IsNullOrWhiteSpace(Reason))
        results.Add($"Reason: {Reason}.");

      if(!String.IsNullOrWhiteSpace(Detail))
        results.Add($"Detail: {Detail}.");

      if(!String.IsNullOrWhiteSpace(Node))
        results.Add($"Node: {Node}.");

      if(!String.IsNullOrWhiteSpace(Role))
        results.Add($"Role: {Role}.");

      return results;
    }

    public static SoapFault Create(XDocument document)
    {
      // Both a null document and a document without a Fault element end here with the
      // EmptyXmlDocument message.
      if(!TryCreate(document, out var fault))
        throw new SoapException(Constants.SoapErrors.EmptyXmlDocument);

      return fault;
    }

    public static Boolean TryCreate(XDocument? document, out SoapFault? fault)
    {
      if(document == default)
      {
        fault = default;

        return false;
      }

      // The search starts below the root, so the root itself is never treated as the fault. The
      // first matching descendant in document order is used.
      var faultElement = document.Root?.Descendants().FirstOrDefault((element) => element.Name == Constants.SoapNames.FaultName);
      if(faultElement == default)
      {
        fault = default;

        return false;
      }

      // Both queries are deferred LINQ over the fault element's attributes. Namespace declarations
      // become SoapNamespace entries, and all other attributes are kept as they are.
      var namespaces = from attribute in faultElement.Attributes() where attribute.IsNamespaceDeclaration select new Components.SoapNamespace(attribute.Name.LocalName, attribute.Value);
      var attributes = from attribute in faultElement.Attributes() where !attribute.IsNamespaceDeclaration select attribute;

      var descendants = faultElement.Descendants().ToList();

      // Any descendant with the local name Code, in any namespace, switches to the 1.2 reading.
      // The 1.1 name faultcode does not match, because string Equals is case-sensitive.
      var descendant12 = descendants.FirstOrDefault((element) => element.Name.LocalName.Equals(Constants.SoapNames.Version12FaultCodeElement));
      if(descendant12 == default)
      {
        // Each 1.1 field is taken from the first descendant with that local name. XElement.Value
        // joins all the text beneath that element, so a detail with nested elements comes back as
        // flat text.
        fault = new(
          new Version11SoapFault(
            descendants.FirstOrDefault((element) => element.Name.LocalName.Equals(Constants.SoapNames.Version11FaultCodeElement))?.Value,
            descendants.FirstOrDefault((element) => element.Name.LocalName.Equals(Constants.SoapNames.Version11FaultStringElement))?.Value,
            descendants.FirstOrDefault((element) => element.Name.LocalName.Equals(Constants.SoapNames.Version11FaultActorElement))?.Value,
            descendants.FirstOrDefault((element) => element.Name.LocalName.Equals(Constants.SoapNames.Version11FaultDetailElement))?.Value,
            attributes, namespaces
          ),
          default
        );

        return true;
      }

      // Value and Subcode are looked up only beneath Code, so Value elements elsewhere in the
      // fault are never taken for the code. Any nested text inside Subcode is flattened into one
      // string.
      var descendantCodes = descendant12.Descendants().ToList();

      fault = new(
        default,
        new Version12SoapFault(
          descendantCodes.FirstOrDefault((element) => element.Name.LocalName.Equals(Constants.SoapNames.Version12FaultCodeValueElement))?.Value,
          descendantCodes.FirstOrDefault((element) => element.Name.LocalName.Equals(Constants.SoapNames.Version12FaultCodeSubcodeElement))?.Value,
          descendants.FirstOrDefault((element) => element.Name.LocalName.Equals(Constants.SoapNames.Version12FaultReasonElement))?.Value,
          descendants.FirstOrDefault((element) => element.Name.LocalName.Equals(Constants.SoapNames.Version12FaultDetailElement))?.Value,
          descendants.FirstOrDefault((element) => element.Name.LocalName.Equals(Constants.SoapNames.Version12FaultNodeElement))?.Value,
          descendants.FirstOrDefault((element) => element.Name.LocalName.Equals(Constants.SoapNames.Version12FaultRoleElement))?.Value,
          attributes, namespaces
        )
      );

      return true;
    }
  }
}
