/*
 * Defines the object functions that each data source request must implement, and routes a function
 * id with its raw parameter array to them. Execute reads the parameters by position or by type for
 * each function, and returns an UnsupportedRequest status for ids it does not handle instead of
 * throwing. FdbRequest reads field database objects by letting a stored procedure fill an
 * XmlDocument. The view read throws on a nonzero status and deserializes the document. The CIF
 * read hands back both the status and the document.
 */
using System;
using System.Linq;
using System.Xml;
using SolreTra.Garvevex.DataAccess.DataSourceAddressResolution;
using SolreTra.Garvevex.DataAccess.DataTypes;
using SolreTra.Garvevex.DataAccess.FunctionSpecification;
using SolreTra.Garvevex.DataAccess.RequestManagement;
using SolreTra.GarvevexIII.Constants;

namespace SolreTra.Garvevex.DataAccess.Fdb.LocalRequests
{
    /// <summary>
    /// Base of the requests on the objects of a data source: the object functions (read, view
    /// read, write, create, delete, commands, events) dispatched to the source's implementation.
    /// </summary>
    public abstract class ObjectRequest : SimpleLocalRequest
    {
        public abstract Command SendCommand(string objectRef, Command cmd);

        public abstract Command GetEvents(Command cmd);

        public abstract GarvevexItems ReadAttributes(GarvevexItems items);

        protected internal abstract GarvevexObjects ReadViewAttributes(string objectRef, ushort[] attrNos, ushort[] attrOnlineNos, ushort[] attrElements);

        protected internal abstract StatusResult WriteAttributes(params ObjectInstance[] objsToWrite);

        protected internal abstract StatusResult CreateObject(ObjectInstance createObject);

        protected internal abstract StatusResult DeleteItem(string reference);

        /// <summary>Reads some attributes of one object.</summary>
        protected ObjectInstance ReadAttributes(string objectRef, ushort[] attrNos)
        {
            var items = new GarvevexItems { new GarvevexItem(objectRef, attrNos) };
            // The abstract ReadAttributes must return at least one entry, and the first must be a
            // GarvevexItem. Otherwise the index or the cast throws.
            return ((GarvevexItem)ReadAttributes(items)[0]).ReadObject;
        }

        /// <summary>Runs an object function on a request.</summary>
        internal static object Execute(ObjectRequest request, CCTFunctionId functionId, DataReference reference, object[] parameters)
        {
            switch (functionId)
            {
                case CCTFunctionId.SendCommand:
                    // The data reference is passed as its string form, and parameters[0] must be a
                    // Command or the cast throws.
                    return request.SendCommand(reference.ToString(), (Command)parameters[0]);
                case CCTFunctionId.GetEvents:
                    return request.GetEvents((Command)parameters[0]);
                case CCTFunctionId.ReadAttributes:
                    // OfType drops every parameter that is not a GarvevexItem, so an empty or
                    // mismatched array reads an empty item list.
                    return request.ReadAttributes(new GarvevexItems(parameters.OfType<GarvevexItem>().ToArray()));
                case CCTFunctionId.ReadViewAttributes:
                    // The online numbers and the elements are optional trailing parameters. With a
                    // single parameter, both become empty arrays.
                    return request.ReadViewAttributes(reference.ToString(), (ushort[])parameters[0],
                        parameters.Length > 1 ? (ushort[])parameters[1] : new ushort[0],
                        parameters.Length > 2 ? (ushort[])parameters[2] : new ushort[0]);
                case CCTFunctionId.WriteAttributes:
                    // As with reading, parameters that are not ObjectInstance values are skipped
                    // silently.
                    return request.WriteAttributes(parameters.OfType<ObjectInstance>().ToArray());
                case CCTFunctionId.CreateObject:
                    return request.CreateObject((ObjectInstance)parameters[0]);
                case CCTFunctionId.DeleteObject:
                    // The delete needs only the reference, so any parameters are ignored.
                    return request.DeleteItem(reference.ToString());
            }
            // The status carries the reference as FailedObject, so the caller can tell which
            // object the unsupported call was for.
            return new StatusResult(Status.UnsupportedRequest, "The function " + functionId + " is unknown to " + request.GetType().Name + ".") { FailedObject = reference };
        }
    }

    /// <summary>Reads objects from the field database.</summary>
    internal static class FdbRequest
    {
        /// <summary>The view attributes (and elements) of an object, read by the view stored procedure.</summary>
        internal static GarvevexObjects ReadViewAttrs(string objectRef, ushort[] attrNos, ushort[] attrElements, IFdbStoredProcedures procs)
        {
            var xml = new XmlDocument();
            ushort status = procs.FDBReadViewAttributes(objectRef, attrNos, attrElements, xml);
            // A nonzero procedure status is cast to Status and raised as a GarvevexException, so
            // callers never get a partial result.
            if (status != 0)
                throw new GarvevexException((Status)status, "Reading the view attributes of " + objectRef + " failed.");
            return GarvevexObjects.Deserialize(new XmlNodeReader(xml.DocumentElement));
        }

        /// <summary>The CIF (all objects) of a system as XML.</summary>
        internal static Status CreateCifXml(string systemDbId, bool fullObjectList, FdbStoredProcWrapper procs, out XmlDocument doc)
        {
            doc = new XmlDocument();
            // Unlike the view read, a failure is not thrown: the status is returned. The out
            // document is assigned before the call, so it is never null.
            return (Status)procs.FDBGetArchive(systemDbId, doc);
        }
    }
}
