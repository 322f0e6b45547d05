/*
 * Carries a security token and a LoginUser, and writes them as a LoginResult element with the user
 * name, the user ID and the token parsed back into XML.
 */
using System;
using System.Xml.Linq;
using Garvevex.Components.Soap.Constants;
using Garvevex.Components.Soap.Utilities;

namespace Garvevex.Components.Soap.Components.Login
{
  public class LoginResult
  {
    public LoginResult(String? namespaceUri, String securityToken, LoginUser user)
    {
      NamespaceUri   = namespaceUri;
      SecurityToken  = securityToken;

      // A token that XmlHelper.TryParseXml rejects, or a null user, ends construction with a
      // SoapException. ToXml relies on this when it calls XElement.Parse.
      if(!XmlHelper.TryParseXml(securityToken, out XElement? _))
        throw new SoapException(SoapErrors.InvalidLoginResultSecurityToken);

      User = user ?? throw new SoapException(SoapErrors.EmptyUser);
    }

    public XNamespace? NamespaceUri{
      get;
    }

    public String SecurityToken{
      get;
    }

    public LoginUser User{
      get;
    }

    public XElement ToXml() =>
      new(
        (NamespaceUri ?? XNamespace.None)+GarvevexSoap.LoginResultElementName,
        new XElement((NamespaceUri ?? XNamespace.None)+GarvevexSoap.LoginUserNameElementName, User.Name),
        new XElement((NamespaceUri ?? XNamespace.None)+GarvevexSoap.LoginUserIdElementName, User.Id),
        new XElement((NamespaceUri ?? XNamespace.None)+GarvevexSoap.LoginResultSecurityTokenElementName, XElement.Parse(SecurityToken))
      );
  }
}
