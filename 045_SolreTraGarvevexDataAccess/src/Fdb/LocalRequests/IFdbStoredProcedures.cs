using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Xml;
using SolreTra.Garvevex.DataAccess.DataTypes;
using SolreTra.Garvevex.DataAccess.LocalRequests;
using SolreTra.GarvevexIII.Constants;

namespace SolreTra.Garvevex.DataAccess.Fdb.LocalRequests
{
    /// <summary>
    /// Operations on the configuration database, most of them backed by stored procedures.
    /// </summary>
    interface IFdbStoredProcedures
    {
        /// <summary>
        /// to retrieve peer items as well as children items whose TagName1 is Library.
        /// </summary>
        /// <param name="rootItemId">root item id</param>
        /// <returns>DataSet</returns>
        DataSet FDBGetFQRChildren(string rootItemId);
        /// <summary>
        /// calls FDBCreateObject to add a device to an svp
        /// </summary>
        /// <param name="xmlNode">xml node</param>
        /// <param name="gItemId">out item id</param>
        /// <returns>status</returns>
        Status createobjectNode(XmlNode xmlNode, out System.Guid gItemId);
        /// <summary>
        /// to read values of an object's attributes
        /// </summary>
        /// <param name="strReference">item's reference</param>
        /// <param name="attrNos">array of attribute ids</param>
        /// <param name="xmlResult">xml result containing attribute values</param>
        /// <returns>status</returns>
        ushort FDBReadAttributes(string strReference, IEnumerable<ushort> attrNos, XmlDocument xmlResult);
        /// <summary>
        /// To read value of attributes of multiple objects
        /// </summary>
        /// <param name="itemAttrsXml">xml element containing item ids and attribute ids</param>
        /// <param name="xmlResult">xml of retrieved data</param>
        /// <returns>status code of the stored proc call</returns>
        ushort FDBMultipleReadAttributes(string itemAttrsXml, XmlDocument xmlResult);
        /// <summary>
        /// To read values of an object's view attributes
        /// </summary>
        /// <param name="strReference">item id</param>
        /// <param name="attrNos">array of view attribute ids</param>
        /// <param name="attrElements">array of view attribute elements</param>
        /// <param name="xmlResult">xml result containing attribute values</param>
        /// <returns>status</returns>
        ushort FDBReadViewAttributes(string strReference, ushort[] attrNos, ushort[] attrElements, XmlDocument xmlResult);
        /// <summary>
        /// To get a reference from the item's BACNet class and instance id
        /// </summary>
        /// <param name="parentId">parent ID</param>
        /// <param name="classId">class Id</param>
        /// <param name="instanceId">instance id</param>
        /// <param name="reference">item reference</param>
        /// <returns>status</returns>
        ushort FDBGetReferenceByBACoid(string parentId, ushort classId, uint instanceId, ref string reference);
        /// <summary>
        /// To set values of an object's or multiple objects' writable attributes EditMultiple and temporary CommandInProgress
        /// </summary>
        /// <param name="WriteAttributesXml">xml specifying items and attributes to set</param>
        /// <param name="delete">flag to delete values in command-in-progress that match the new values</param>
        /// <returns>status</returns>
        ushort FDBGetAttributesAndDelete(string WriteAttributesXml, bool delete);
        /// <summary>
        /// To get the total number of states in an enum set
        /// </summary>
        /// <param name="enumSet">enum set id</param>
        /// <returns>error code</returns>
        ushort GetStatesCount(ushort enumSet);
        /// <summary>
        /// To generate the parameters for a dataset object and write them to 
        /// FindCacheMetadata.txt which is used in DatasetRetrival Manager
        /// </summary>
        void WriteDataSetParms();
        /// <summary>
        /// To clone a garvevex item
        /// </summary>
        /// <param name="sReference">Source Item Reference</param>
        /// <param name="dReference">Destination Item Reference</param>
        /// <param name="type">Clone Type</param>
        /// <param name="data"></param>
        StatusResult FDBCloneGarvevexItem(string sReference, string dReference, CloneType type, string data);
        /// <summary>
        /// To get archive data from database for an item
        /// </summary>
        /// <param name="strReference">item reference</param>
        /// <param name="xmlResult">result xml</param>
        /// <returns>error code from stored procedure</returns>
        ushort FDBGetArchive(string strReference, XmlDocument xmlResult);
        /// <summary>
        /// To generate next available instance for a particular bacnet class
        /// </summary>
        /// <param name="classid"></param>
        /// <returns>next available instance for the class</returns>
        int FDBGetNextGarvevexBacoidInstance(int classid);
        /// <summary>
        /// To delete a garvevex object
        /// </summary>
        /// <param name="strReference">Reference string of the object to delete</param>
        /// <returns>Status</returns>
        StatusResult FDBDeleteObject(string strReference);
        /// <summary>
        /// Gets number of InputAttribute and OutputAttribute
        /// </summary>
        /// <param name="Reference"></param>
        /// <param name="numberOfInputs"></param>
        /// <param name="numberOfOutputs"></param>
        /// <param name="InputAttr"></param>
        /// <param name="OutputAttr"></param>
        /// <returns></returns>
        ushort FDBGetNextAttributeIDs(string Reference, int numberOfInputs, int numberOfOutputs, ref ushort[] InputAttr, ref ushort[] OutputAttr);
        /// <summary>
        /// To begin a database transaction
        /// </summary>
        SqlTransaction FDBBeginTransaction();
        /// <summary>
        /// To commit a database transaction
        /// </summary>
        void FDBCommitTransaction(SqlTransaction transObj);
        /// <summary>
        /// To rollback a database transaction
        /// </summary>
        void FDBRollbackTransaction(SqlTransaction transObj);
        /// <summary>
        /// To set a database transaction
        /// </summary>
        void FDBSetTransaction(SqlTransaction transObj);
        /// <summary>
        /// Resolves the object described by the node to its item id.
        /// </summary>
        System.Guid findObject(XmlNode xmlNode);
        /// <summary>
        /// Writes the property tags in the node onto the item.
        /// </summary>
        void propertyTagNode(XmlNode xmlNode, System.Guid gItemId);
        /// <summary>
        /// Writes the data tags in the node for one attribute of the item.
        /// </summary>
        void dataTagNode(XmlNode xmlNode, System.Guid itemId, System.Guid attributeId, int attributeNumber);
        /// <summary>
        /// Returns the resolved sequence and passes the owning device reference out.
        /// </summary>
        string FDBResolveControlSeq(string reference, out string deviceReference);
        /// <summary>
        /// isFromLibrary tells whether the blocks were read from the library.
        /// </summary>
        XmlNode[] FDBReadBlockMultiple(string xmlBlockList, out bool isFromLibrary);

        /// <summary>
        /// The input is XML listing the clone operations.
        /// </summary>
        void FDBCloneMultiple(string xmlInput);
        System.Guid GetItemidFromBacoid(string bacnetClassid, int instance);
        /// <summary>
        /// Null when no class id is found for the reference.
        /// </summary>
        int? GetGarvevexClassId(string itemReference);
        StatusResult GetAdvancedReferences(string itemReference);
        XmlDocument AddNilFlag(XmlDocument Doc);
        /// <summary>
        /// Nonzero return with errorMessage reports a failed lookup.
        /// </summary>
        int FDBLookupNameFromEnum(int enumSetId, int enumMemberId, out string errorMessage, out string stdName);
        int FDBLookupParent(string representationName, string itemId, out string errorMessage, out System.Guid parentItemId);
        /// <summary>
        /// isLibrary limits the search to library items or excludes them.
        /// </summary>
        List<string> FDBFindItemByClass(ushort classId, bool isLibrary);
    }
}
