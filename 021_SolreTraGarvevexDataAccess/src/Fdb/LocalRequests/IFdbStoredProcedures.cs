using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Xml;

using Status = SolreTra.GarvevexIII.Constants.Status;
using SolreTra.Garvevex.DataAccess.DataTypes;

using SolreTra.Garvevex.DataAccess.LocalRequests;

namespace SolreTra.Garvevex.DataAccess.Fdb.LocalRequests
{
	/// <summary>
	/// Interface IFdbStoredProcedures 
	/// All the Stored Procedures in System DB & Appdb should be defined in this Interface file.
	/// All these Stored Procedures are be accessed from C++ layers.FDBRequest.cpp
	/// Please it is very importatn to make sure all these procedures exist else it will blow huge at runtime.
	/// </summary>
	internal interface IFdbStoredProcedures
	{
		// All the Stored Procedures in System DB & Appdb should be defined in this Interface file.
		DataSet FDBGetFQRChildren(string rootItemId);
		// Functions related to Create and Delete objects in FDB for Streaming Interface in Network Association Tool (NAT)
		Status createobjectNode(System.Xml.XmlNode xmlNode, out Guid gItemId);

		/// <summary>
		/// Calls Attribute Read from a Object.
		/// </summary>
		/// <param name="strReference">xml string Response</param>
		/// <param name="attrNos">attrNos</param>
		/// <param name="xmlResult">xmlResult</param>
		/// <returns>ushort status</returns>
		ushort FDBReadAttributes(string strReference, IEnumerable<ushort> attrNos, XmlDocument xmlResult);

		/// <summary>
		/// Like FDBReadAttributes, results go into the caller's xmlResult and the ushort carries
		/// the status.
		/// </summary>
		ushort FDBMultipleReadAttributes(string itemAttrsXml, XmlDocument xmlResult);

		/// <summary>
		/// Calls Attribute Read from a Object.
		/// </summary>
		/// <param name="strReference">xml string Response</param>
		/// <param name="attrNos">attrNos</param>
		/// <param name="attrElements">attrElements</param>
		/// <param name="xmlResult">xmlResult</param>
		/// <returns>ushort status</returns>
		ushort FDBReadViewAttributes(string strReference, ushort[] attrNos, ushort[] attrElements, XmlDocument xmlResult);

		/// <summary>
		/// Calls FDB to get a source Reference corresponding to a Bacoid for a Item.
		/// </summary>
		/// <param name="parentId">parentId</param>
		/// <param name="classId">classId</param>
		/// <param name="instanceId">instanceId</param>
		/// <param name="reference">reference</param>
		/// <returns>ushort number indicating status of the operation</returns>
		ushort FDBGetReferenceByBACoid(string parentId, ushort classId, uint instanceId, ref string reference);

		/// <summary>
		/// This function writes to a Object corresponding to the Reference Specified from
		/// the Xml Given.
		/// </summary>
		/// <param name="WriteAttributesXml">XML input parameter like a collection to write to a Object</param>
		/// <param name="delete">bool if the object should be deleted or not</param>
		/// <returns>ushort</returns>
		ushort FDBGetAttributesAndDelete(string WriteAttributesXml, bool delete);

		ushort GetStatesCount(ushort enumSet);

		void WriteDataSetParms();

		/// <summary>
		/// type takes a single CloneType value, which is not a flag set.
		/// </summary>
		StatusResult FDBCloneGarvevexItem(string sReference, string dReference, CloneType type, String data);

		ushort FDBGetArchive(string strReference, XmlDocument xmlResult);

		int FDBGetNextGarvevexBacoidInstance(int classid);

		/// <summary>
		/// This function deletes a Object corresponding to the Reference Specified from
		/// the Xml Given.
		/// </summary>
		/// <param name="strReference">Reference of the Item to be Deleted</param>
		/// <returns>StatusResult</returns>
		StatusResult FDBDeleteObject(String strReference);

		/// <summary>
		/// InputAttr and OutputAttr are passed by ref, so the implementation may replace the
		/// caller's arrays rather than only fill them.
		/// </summary>
		ushort FDBGetNextAttributeIDs(String Reference, int numberOfInputs, int numberOfOutputs, ref ushort[] InputAttr, ref ushort[] OutputAttr);

		// Methods used for setting up transaction and committing / Rolling Back the transactions. Try not to use ADO.Net API's as it may interfere
		// with the transaction and cause serious issues.
		SqlTransaction FDBBeginTransaction();
		/// <summary>
		/// These take a SqlTransaction such as the one FDBBeginTransaction returns.
		/// </summary>
		void FDBCommitTransaction(SqlTransaction transObj);
		void FDBRollbackTransaction(SqlTransaction transObj);
		void FDBSetTransaction(SqlTransaction transObj);

		Guid findObject(System.Xml.XmlNode xmlNode);

		void propertyTagNode(System.Xml.XmlNode xmlNode, Guid gItemId);

		void dataTagNode(System.Xml.XmlNode xmlNode, Guid itemId, Guid attributeId, int attributeNumber);

		string FDBResolveControlSeq(String reference, out String deviceReference);

		/// <summary>
		/// isFromLibrary is an out parameter, so it is always set when the call returns normally.
		/// </summary>
		XmlNode[] FDBReadBlockMultiple(String xmlBlockList, out bool isFromLibrary);

		void FDBCloneMultiple(String xmlInput);

		Guid GetItemidFromBacoid(string bacnetClassid, int instance);

        /// <summary>
        /// Nullable, so callers must handle a null class id.
        /// </summary>
        int? GetGarvevexClassId(string itemReference);

        StatusResult GetAdvancedReferences(string itemReference);

		XmlDocument AddNilFlag(XmlDocument Doc);

		/// <summary>
		/// The status comes back as an int; errorMessage and stdName are out parameters, so they
		/// are always assigned when the call returns normally.
		/// </summary>
		int FDBLookupNameFromEnum(int enumSetId, int enumMemberId, out string errorMessage, out string stdName);

		int FDBLookupParent(string representationName, string itemId, out string errorMessage, out Guid parentItemId);

		/// <summary>
		/// Class ids have different types across this interface: UInt16 here and in
		/// FDBGetReferenceByBACoid, int in FDBGetNextGarvevexBacoidInstance, and string in
		/// GetItemidFromBacoid.
		/// </summary>
		List<string> FDBFindItemByClass(UInt16 classId, bool isLibrary);

	}
}
