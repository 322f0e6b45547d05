/*
 * Holds one request header as a trimmed name and value. It throws SoapException when the name is
 * null or blank, or when the value argument is null or whitespace.
 */
using System;
using Garvevex.Components.Soap.Constants;

namespace Garvevex.Components.Soap.Components
{
  public class RequestHeader
  {
    public RequestHeader(String? name, String? value)
    {
      Name = (name ?? String.Empty).Trim();
      if(String.IsNullOrWhiteSpace(Name))
        throw new SoapException(SoapErrors.EmptyRequestHeaderName);

      Value = (value ?? String.Empty).Trim();
      if(String.IsNullOrWhiteSpace(value))
        throw new SoapException(SoapErrors.EmptyRequestHeaderValue);
    }

    public String Name{
      get;
    }

    public String Value{
      get;
    }
  }
}
