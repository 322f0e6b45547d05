/*
 * Names and addresses for the Garvevex web services: element names used by the login and header
 * builders, namespace URIs that build on one another, and default service URLs.
 */
using System;

namespace Garvevex.Components.Soap.Constants
{
  public static class GarvevexSoap
  {
    public static String ArchiveElementName{
      get;
    } = "Archive";

    public static String ArchiveNameElementName{
      get;
    } = "Name";

    public static String LoginResultElementName{
      get;
    } = "LoginResult";

    public static String LoginResultSecurityTokenElementName{
      get;
    } = "securityToken";

    public static String LoginUserIdElementName{
      get;
    } = "UserId";

    public static String LoginUserNameElementName{
      get;
    } = "UserName";

    public static String LoginUserHostName{
      get;
    } = "HostName";

    public static String LoginFipsEnabled{
      get;
    } = "FipsEnabled";

    public static String BaseNamespaceUri{
      get;
    } = "http://solretra.com/GarvevexIII";

    /// <summary>
    /// Each derived URI is computed from the member above it when the class is initialized. Static
    /// initializers run in textual order, so BaseNamespaceUri and WebServicesNamespaceUri must stay
    /// declared before the members that use them.
    /// </summary>
    public static String CoreNamespaceUri{
      get;
    } = $"{BaseNamespaceUri}/2002/3/Core";

    public static String WebServicesNamespaceUri{
      get;
    } = $"{BaseNamespaceUri}/WebServices";

    public static String ItemCreationNamespaceUri{
      get;
    } = $"{WebServicesNamespaceUri}/Item/Creation";

    /// <summary>
    /// This is a field, not a property. Its value is ItemCreationNamespaceUri with /CreateItem
    /// appended, so it depends on the same initialization order.
    /// </summary>
    public static String CreateItemRequestHeaderValue = $"{ItemCreationNamespaceUri}/CreateItem";

    public static String DefaultBaseWebServiceUrl{
      get;
    } = "http://localhost/GarvevexIII/WS/";

    /// <summary>
    /// This is a relative path; it holds no scheme or host of its own.
    /// </summary>
    public static String CreationWebServiceUrl{
      get;
    } = "Item/Creation.asmx";
  }
}
