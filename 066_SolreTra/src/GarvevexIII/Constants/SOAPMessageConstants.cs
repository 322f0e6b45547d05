/*
 * Names and namespaces used when building or reading SOAP messages: the envelope namespace, the
 * namespace for the login result, element local names, attribute names and a fixed user name.
 */
namespace SolreTra.GarvevexIII.Constants
{
    public class SOAPMessageConstants
    {
        /// <summary>
        /// The standard SOAP 1.1 envelope namespace, in which the Envelope, Header and Body
        /// elements live.
        /// </summary>
        public const string SOAP_ENVELOPE_NAMESPACE = "http://schemas.xmlsoap.org/soap/envelope/";
        public const string SOAP_LOGINRESULT_NAMESPACE = "http://solretra.com/GarvevexIII/WebServices/Item/MonitoringAndCommanding";
        public const string SOAP_ELEMENTTYPE_ENVELOPE = "Envelope";
        public const string SOAP_ELEMENTTYPE_HEADER = "Header";
        public const string SOAP_ELEMENTTYPE_FFI = "FFI";
        public const string SOAP_ELEMENTTYPE_ENCRYPTEDCERTIFICATE = "EncryptedCertificate";
        public const string SOAP_ELEMENTTYPE_LOGINRESULT = "LoginResult";
        public const string SOAP_ELEMENTTYPE_USERNAME = "UserName";
        public const string SOAP_ELEMENTTYPE_USERID = "UserId";
        public const string SOAP_ELEMENTTYPE_SECURITYTOKEN = "securityToken";
        public const string SOAP_ELEMENTTYPE_ENCRYPTEDDATA = "EncryptedData";
        /// <summary>
        /// A prefixed qualified name, unlike Body below; it matches only where the document uses
        /// the SOAP-ENV prefix.
        /// </summary>
        public const string SOAP_ELEMENTTYPE_SOAP_BODY = "SOAP-ENV:Body";
        public const string SOAP_ELEMENTTYPE_BODY = "Body";
        public const string SOAP_ELEMENTTYPE_REFERENCE = "reference";
        public const string SOAP_ELEMENTTYPE_CHILD_REFERENCE = "childReference";
        public const string SOAP_ELEMENTTYPE_CLASSID = "classId";
        /// <summary>
        /// XML names are case-sensitive, so ID here and id below are different attributes.
        /// </summary>
        public const string SOAP_ATTRIBUTE_ENCRYPTEDDATA_ID = "ID";
        public const string SOAP_ATTRIBUTE_COMMAND_USERID = "userId";
        public const string SOAP_ATTRIBUTE_COMMAND_ID = "id";
        /// <summary>
        /// A user name value, not an element or attribute name.
        /// </summary>
        public const string USERNAME_INTRACOMPUTER = "IntraComputer";
        public const string SOAP_ELEMENTTYPE_SESSION_TOKEN = "SessionToken";
        public const string SOAP_ELEMENTTYPE_PASSWORD = "password";
        public const string SOAP_ELEMENTTYPE_HOSTNAME = "HostName";
    }
}
