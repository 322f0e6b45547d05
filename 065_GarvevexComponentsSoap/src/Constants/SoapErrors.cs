/*
 * Message texts passed to SoapException by the constructors and factories that validate input and
 * output.
 */
using System;

namespace Garvevex.Components.Soap.Constants
{
  public static class SoapErrors
  {
    public static String EmptyBody{
      get;
    } = "Empty body.";

    public static String EmptyNamespace{
      get;
    } = "Empty namespace.";

    public static String InvalidLoginResultSecurityToken{
      get;
    } = "Invalid security token.";

    public static String EmptyUser{
      get;
    } = "Empty user.";

    public static String EmptyUserName{
      get;
    } = "Empty user name.";

    /// <summary>
    /// This message holds a {0} placeholder, so it has to be run through String.Format with the
    /// offending value before use. The other messages are used as they stand.
    /// </summary>
    public static String InvalidUserIdFormat{
      get;
    } = "Invalid user ID \"{0}\".";

    public static String EmptyRequestHeaderName{
      get;
    } = "Empty request header name.";

    public static String EmptyRequestHeaderValue{
      get;
    } = "Empty request header value.";

    public static String EmptyXmlDocument{
      get;
    } = "Empty XML document.";

    public static String EmptyXmlElement{
      get;
    } = "Empty XML element.";
  }
}
