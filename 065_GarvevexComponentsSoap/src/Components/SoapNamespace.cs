/*
 * Pairs a namespace prefix with its URI, both converted from strings, for the xmlns declarations
 * written by the containers.
 */
using System;
using System.Xml.Linq;

namespace Garvevex.Components.Soap.Components
{
  public class SoapNamespace
  {
    public SoapNamespace(String prefix, String uri)
    {
      Prefix = prefix;
      Uri = uri;
    }

    public XName Prefix{
      get;
    }

    public XNamespace Uri{
      get;
    }
  }
}
