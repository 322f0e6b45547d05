using System.Xml;
using SolreTra.GarvevexIII.CoreXmlDatatypes;

namespace SolreTra.GarvevexIII
{
    /// <summary>
    /// Object creation and deletion services.
    /// </summary>
    public interface ICreation
    {
        /// <summary>
        /// Creates an object from its XML description.
        /// </summary>
        int CreateObject(XmlNode InXml, out string FailedObject, out int FailedProperty, out int FailedIndex);

        /// <summary>
        /// Creates an object from its XML description on behalf of a user.
        /// </summary>
        int CreateObject(XmlNode InXml, out string FailedObject, out int FailedProperty, out int FailedIndex, string userName);

        /// <summary>
        /// Creates an object from its XML description on behalf of a user, with signature and annotation.
        /// </summary>
        int CreateObject(XmlNode InXml, out string FailedObject, out int FailedProperty, out int FailedIndex, string userName, AuditTrails.Signature signature, Annotation annotation);

        /// <summary>
        /// Deletes an object.
        /// </summary>
        int DeleteObject(string reference);

        /// <summary>
        /// Deletes an object on behalf of a user.
        /// </summary>
        int DeleteObject(string reference, string userName);

        /// <summary>
        /// Deletes an object on behalf of a user, with signature and annotation.
        /// </summary>
        int DeleteObject(string reference, string userName, AuditTrails.Signature signature, Annotation annotation);

        /// <summary>
        /// Gets the objects that may be parents of an object of the given class.
        /// </summary>
        navView GetPotentialParents(string reference, int classId, int subClassId, string classVersion);

        /// <summary>
        /// Gets the objects that may be parents of an object of the given class, down to the given level.
        /// </summary>
        navView GetPotentialParentsWithLevel(string reference, int classId, int subClassId, string classVersion, int level);
    }

    /// <summary>
    /// Object creation services that accept create options.
    /// </summary>
    public interface ICreationEx : ICreation
    {
        /// <summary>
        /// Creates an object from its XML description using the given create options.
        /// </summary>
        int CreateObjectWithCreateOptions(XmlNode InXml, out string FailedObject, out int FailedProperty, out int FailedIndex, ushort createOptions);

        /// <summary>
        /// Creates an object from its XML description on behalf of a user using the given create options.
        /// </summary>
        int CreateObjectWithCreateOptions(XmlNode InXml, out string FailedObject, out int FailedProperty, out int FailedIndex, string userName, ushort createOptions);

        /// <summary>
        /// Creates an object from its XML description on behalf of a user, with signature, annotation and create options.
        /// </summary>
        int CreateObjectWithCreateOptions(XmlNode InXml, out string FailedObject, out int FailedProperty, out int FailedIndex, string userName, AuditTrails.Signature signature, Annotation annotation, ushort createOptions);
    }
}
