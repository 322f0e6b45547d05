/*
 * Builds the SOAP Header element from a list of child elements, plus optional attributes and
 * namespace declarations kept by the SoapContainer base. One constructor can place an Archive
 * block holding an archive name in front of the caller's elements. In every constructor,
 * ListHelper.GetElements produces the stored list, and ToXml writes everything under the caller's
 * namespace.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using Garvevex.Components.Soap.Components;
using Garvevex.Components.Soap.Constants;
using Garvevex.Components.Soap.Utilities;

namespace Garvevex.Components.Soap.Containers
{
  public class SoapHeader :
    SoapContainer
  {
    public SoapHeader(IEnumerable<XElement> elements, IEnumerable<XAttribute> attributes, IEnumerable<SoapNamespace> namespaces) :
      base(attributes, namespaces)
    {
      Elements = ListHelper.GetElements(elements);
    }

    public SoapHeader(IEnumerable<XElement> elements) :
      this(elements, default(IEnumerable<XAttribute>), default(IEnumerable<SoapNamespace>))
    {
    }

    public SoapHeader(IEnumerable<XElement> elements, XNamespace archiveNamespace, String archiveName) :
      base(default(IEnumerable<XAttribute>), default(IEnumerable<SoapNamespace>))
    {
      // The Archive block is added only when both the namespace and the name are non-null. If the
      // element list is null, it is replaced by a list containing just that block.
      if(archiveNamespace != default(XNamespace) && archiveName != default(String))
      {
        var additionalElement = new XElement(
          archiveNamespace+GarvevexSoap.ArchiveElementName,
          new XElement(archiveNamespace+GarvevexSoap.ArchiveNameElementName, archiveName)
        );

        elements = elements != default(IEnumerable<XElement>) ? elements.Prepend(additionalElement) : new List<XElement>{additionalElement};
      }

      Elements = ListHelper.GetElements(elements);
    }

    public IReadOnlyList<XElement> Elements{
      get;
    }

    public XElement ToXml(XNamespace ns)
    {
      if(ns == default(XNamespace))
        throw new SoapException(SoapErrors.EmptyNamespace);

      var header = new XElement(ns+SoapNames.HeaderElement);
      if(Namespaces.Any())
        header.Add(Namespaces.Select((xns) => new XAttribute(XNamespace.Xmlns+xns.Prefix.LocalName, xns.Uri)));

      foreach(var attribute in Attributes)
        header.Add(attribute.Name.Namespace == XNamespace.None ?
          new XAttribute(ns+attribute.Name.LocalName, attribute.Value) :
          attribute
        );

      // Child elements are appended after the attributes, in the order held by Elements. With no
      // elements, the Header is still written, but empty.
      if(Elements.Any())
        header.Add(Elements);

      return header;
    }
  }
}
