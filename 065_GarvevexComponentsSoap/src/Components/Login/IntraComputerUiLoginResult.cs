/*
 * Holds the outcome of a login and writes it as a LoginResult XML element. Both constructors
 * reject a security token that XmlHelper.TryParseXml cannot parse, so ToXml can later call
 * XElement.Parse on it safely. The short constructor fills the user fields with fixed values, and
 * the long one takes them from the caller.
 */
using System;
using System.Xml.Linq;
using Garvevex.Components.Soap.Constants;
using Garvevex.Components.Soap.Utilities;

namespace Garvevex.Components.Soap.Components.Login
{
  public class IntraComputerUiLoginResult
  {
    public IntraComputerUiLoginResult(String? namespaceUri, String securityToken)
    {
      if(!XmlHelper.TryParseXml(securityToken, out XElement? _))
        throw new SoapException(SoapErrors.InvalidLoginResultSecurityToken);

      NamespaceUri = namespaceUri;
      SecurityToken = securityToken;

      // These fixed values give user ID -1, a non-blank host name and a set FIPS flag, so ToXml
      // always writes the HostName and FipsEnabled elements for this constructor.
      UserId = -1;
      UserName = "IntraComputer";
      HostName = "JALBERIO-UI";
      FipsEnabled = true;
    }

    public IntraComputerUiLoginResult(String? namespaceUri, String securityToken, Int32 userId, String userName, String? hostName, Boolean? fipsEnabled)
    {
      if(!XmlHelper.TryParseXml(securityToken, out XElement? _))
        throw new SoapException(SoapErrors.InvalidLoginResultSecurityToken);

      // Only the user name is checked. A blank host name or a null FIPS flag is accepted, and
      // ToXml leaves it out.
      if(String.IsNullOrWhiteSpace(userName))
        throw new SoapException(SoapErrors.EmptyUserName);

      NamespaceUri = namespaceUri;
      SecurityToken = securityToken;

      UserId = userId;
      UserName = userName.Trim();
      HostName = hostName;
      FipsEnabled = fipsEnabled;
    }

    public XNamespace? NamespaceUri{
      get;
    }

    public String SecurityToken{
      get;
    }

    public Int32 UserId{
      get;
    }

    public String UserName{
      get;
    }

    public String? HostName{
      get;
    }

    public Boolean? FipsEnabled{
      get;
    }


    public XElement ToXml()
    {
      // A null NamespaceUri falls back to the empty namespace here.
      XNamespace ns = NamespaceUri ?? XNamespace.None;

      // Children are written as UserName, UserId, optional HostName, optional FipsEnabled, then
      // the token. The default branches pass null, which XElement ignores, so no empty element
      // appears. The token is parsed again so that it goes in as child markup rather than as
      // escaped text.
      return new(
        ns+GarvevexSoap.LoginResultElementName,
        new XElement(ns+GarvevexSoap.LoginUserNameElementName, UserName),
        new XElement(ns+GarvevexSoap.LoginUserIdElementName, UserId),
        String.IsNullOrWhiteSpace(HostName) ?
          default :
          new XElement(ns+GarvevexSoap.LoginUserHostName, HostName),
        !FipsEnabled.HasValue ?
          default :
          new XElement(ns+GarvevexSoap.LoginFipsEnabled, FipsEnabled),
        new XElement(ns+GarvevexSoap.LoginResultSecurityTokenElementName, XElement.Parse(SecurityToken))
      );
    }
  }
}
