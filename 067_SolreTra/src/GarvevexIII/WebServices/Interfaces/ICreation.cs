/*
 * Creates and deletes child items under a reference, and looks up potential parents for a class,
 * subclass and version and the valid child types.
 */
using System.Xml;
using SolreTra.GarvevexIII.Security;

namespace SolreTra.GarvevexIII.WebServices.Interfaces
{
    public interface ICreation
    {
        CreateItemResult CreateItem(string reference, XmlNode creationRequest);

        int DeleteItem(string reference, string childReference);

        XmlNode GetPotentialParents(string reference, int classId, int subClassId, string classVersion);

        XmlNode GetValidChildTypes(string reference, bool useDictionary);
    }
}
