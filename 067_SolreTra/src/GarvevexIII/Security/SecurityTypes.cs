using System;
using System.Web.Services.Protocols;
using System.Xml.Serialization;

namespace SolreTra.GarvevexIII.Security
{
    /// <summary>
    /// Puts SecurityHeaderExtension on a web method of a proxy: it adds the FFI header to the
    /// request when the request has none.
    /// </summary>
    [AttributeUsage(AttributeTargets.Method)]
    public class FFIHeaderExtensionAttribute : SoapExtensionAttribute
    {
        public override Type ExtensionType
        {
            get { return typeof(SecurityHeaderExtension); }
        }

        public override int Priority { get; set; }
    }

    /// <summary>A client that keeps the server's clock.</summary>
    public interface IRemoteClock
    {
        SolreTra.Garvevex.WebReferences.InternalClock InternalClock { get; set; }
    }

    /// <summary>How the login reaches the server.</summary>
    public enum LoginScheme
    {
        Automatic,
        HTTP,
        HTTPS,
        DEPENDS,
    }

    /// <summary>The user part of the LoginResult SOAP header.</summary>
    public class UserAuthenticationHeader : SoapHeader
    {
        public string UserName;

        public int UserId;
    }

    /// <summary>An XML encryption EncryptedKey element.</summary>
    [XmlType(Namespace = "http://www.w3.org/2001/04/xmlenc#")]
    public class EncryptedKey
    {
    }

    /// <summary>The permissions of a user, one set per category.</summary>
    [Serializable]
    public class UserSecurityRecord
    {
        [XmlElement("permission")]
        public PermissionSet[] CategoryPermission;
    }

    /// <summary>A proxy that carries the user's security record and the annotation header.</summary>
    public interface IUserSecurityRecord
    {
        UserSecurityRecord UserSecurityRecord { get; set; }

        Annotation AnnotationHeader { get; set; }
    }
}
