using SolreTra.GarvevexIII;
using SolreTra.GarvevexIII.AuditTrails;
using SolreTra.GarvevexIII.Constants;
using Constants = SolreTra.GarvevexIII.Constants;
using SolreTra.GarvevexIII.CoreXmlDatatypes;
using System.Xml.Serialization;

namespace SolreTra.Garvevex
{
    public interface IMonitoringAndCommandingCore
    {
        /// <summary>
        /// Provides the FullyQualified Reference of the Connected Device.
        /// </summary>
        /// <returns>Connected Device FullyQualified reference </returns>
        FullyQualifiedReference GetLocalDeviceReference();

        /// <summary>
        /// Reads properties, allowing the caller to pass in the simple string reference of an object, this can be
        /// relative to the connected device, or relative to the site number.  Allso, one of a set of pre-defined
        /// property values can be passed in.  The object and property(ies) will be returned as an xml string.  An 
        /// option parameter value of true can be passed in, which will return all property values as generic objects,
        /// which may be useful to a calling application that is not really concerned with the type of the property
        /// values returned.
        /// </summary>
        string ReadPropertyMultiple(string reference, ushort[] properties, bool useDictionary);
        /// <summary>
        /// Reads one property, chosen by its numeric property number, and returns it untyped, so
        /// the caller must cast it.
        /// </summary>
        object ReadPropertyAsObject(string reference, ushort propNum);
        /// <summary>
        /// Reads the attribute and returns it as T; the caller chooses T and must match the
        /// attribute's actual type.
        /// </summary>
        T ReadPropertyAsType<T>(string reference, Constants.ClassAttr classAttr);

        /// <summary>
        /// Non-throwing form of ReadPropertyAsType: the bool reports success, and result is only
        /// meaningful when it is true.
        /// </summary>
        bool TryReadPropertyAsType<T>(string reference, Constants.ClassAttr classAttr, out T result);

        /// <summary>
        /// The return value is a status code; on failure the out parameters name the object,
        /// property and index that failed.
        /// </summary>
        int WritePropertyMultiple(string xmlData, out string failedObject, out int failedProperty, out int failedIndex);
        int WritePropertyMultiple(string xmlData, out string failedObject, out int failedProperty, out int failedIndex, string userName);
        /// <summary>
        /// Adds a user name, signature and annotation to the write so it can be attributed to that
        /// user.
        /// </summary>
        int WritePropertyMultiple(string xmlData, out string failedObject, out int failedProperty, out int failedIndex, string userName, Signature userSignature, Annotation userAnnotation);

        /// <summary>
        /// Sends the command described by InXml to the referenced object and returns the reply as
        /// an XML string.
        /// </summary>
        string SendCommand(string reference, string InXml, bool useDictionary);
        string SendCommand(string reference, string InXml, bool useDictionary, string userName);
        /// <summary>
        /// Same as the shorter overloads, but also carries the user's signature and annotation.
        /// </summary>
        string SendCommand(string reference, string InXml, bool useDictionary, string userName, Signature userSignature, Annotation userAnnotation);
    }
}
