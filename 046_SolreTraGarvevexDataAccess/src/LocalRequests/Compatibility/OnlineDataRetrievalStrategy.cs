/*
 * Reads device object attributes over a live connection through ConnectionAgent's service adaptor.
 * Each read builds a GarvevexItems request with one item per object, consisting of a reference
 * made by FormatMstpReference and the attribute ids wanted. It sends the request through
 * ReadAttributes and deserializes the response text. Higher-level methods read the child list
 * attribute of LoopInterface instance 2 to find class-598 objects or SABDI interface objects. They
 * also batch attribute reads in groups of at most 200 ids. Finally, they map child list objects to
 * the objects they refer to through attribute 797. The results of ReadAttrValues,
 * GetSabDeviceBACoidToChildListBACoids and GetSabChildListBACoidToJalberioBACoid are shaped to
 * feed one another in that order.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SolreTra.Garvevex.DataAccess.ClassExtensions;
using SolreTra.Garvevex.DataAccess.Communication;
using SolreTra.Garvevex.DataAccess.DataTypes;
using SolreTra.GarvevexIII.Constants;

namespace SolreTra.Garvevex.DataAccess.LocalRequests.Compatibility
{
    internal class OnlineDataRetrievalStrategy : BaseDataRetrievalStrategy
    {
        /// <summary>
        /// Upper limit of attribute ids gathered into one ReadAttributes request by ReadAttrValues.
        /// </summary>
        private const int AttributeRequestCount = 200;
        /// <summary>
        /// Position of the child object identifier inside each child list entry; GetChildListOid
        /// falls back to position 1.
        /// </summary>
        private const int ChildListOidIndex = 2;

        /// <summary>
        /// Runs lazily through yield, so the connection is read only when enumeration starts, and
        /// again on each new enumeration.
        /// </summary>
        public override IEnumerable<GarvevexBACoid> GetSabDeviceBACoids(
            ushort macAddress)
        {
            var mstructure = (GarvevexCollection) ReadAttrValue(
                macAddress,
                new GarvevexBACoid(ClassId.LoopInterface, 2u),
                ClassAttr.ATTR_Loop_Interface_Childlist);

            foreach (var collectionItem in mstructure)
            {
                var item = (GarvevexCollection) collectionItem;

                var childListOid = GetChildListOid(item);

                // Children of any other class number are skipped.
                if (childListOid.ClassNumber == 598)
                    // SAB_Device/MEC (we only need MECs here)
                {
                    yield return childListOid;
                }
            }
        }

        /// <summary>
        /// Reads the same child list attribute as GetSabDeviceBACoids and keeps only entries whose
        /// class is FcSabdiInterfaceObject.
        /// </summary>
        public override IEnumerable<GarvevexBACoid> GetSabdiBACoids(
            ushort macAddress)
        {
            // The same child list; the SABDI interface objects are the children of their class.
            var mstructure = (GarvevexCollection) ReadAttrValue(
                macAddress,
                new GarvevexBACoid(ClassId.LoopInterface, 2u),
                ClassAttr.ATTR_Loop_Interface_Childlist);

            foreach (var collectionItem in mstructure)
            {
                var childListOid = GetChildListOid((GarvevexCollection) collectionItem);
                if (childListOid.ClassId == ClassId.FcSabdiInterfaceObject)
                {
                    yield return childListOid;
                }
            }
        }

        /// <summary>
        /// Returns the identifier at position 2 when it is one, else the one at position 1. It
        /// throws ArgumentException when neither position holds an identifier.
        /// </summary>
        private static GarvevexBACoid GetChildListOid(
            GarvevexCollection mstruct)
        {
            if (mstruct[ChildListOidIndex] is GarvevexBACoid)
            {
                return (GarvevexBACoid) mstruct[ChildListOidIndex];
            }

            // Sometimes the Child List is at index 1

            if (mstruct[1] is GarvevexBACoid)
            {
                return (GarvevexBACoid) mstruct[1];
            }

            throw new ArgumentException(
                "mstruct does not have an expected Child List structure");
        }

        public object ReadAttrValue(
            ushort macAddress, GarvevexBACoid bacoid, ClassAttr attribute)
        {
            return ReadAttrValue(macAddress, bacoid, (ushort) attribute);
        }

        /// <summary>
        /// Requests one attribute of one object addressed by MAC address. A null result means the
        /// response did not hold exactly one item with exactly one attribute, so it cannot be told
        /// apart from an attribute whose value is null.
        /// </summary>
        public override object ReadAttrValue(
            ushort macAddress,
            GarvevexBACoid bacoid,
            ushort attributeId)
        {
            GarvevexItems readPropertyRequests = new GarvevexItems
            {
                new GarvevexItem(
                    FormatMstpReference(macAddress, bacoid),
                    new[] {attributeId})
            };

            var readPropertyResponses = GarvevexItems.Deserialize(ConnectionAgent.Instance.GetServiceAdaptor()
                .ReadAttributes(readPropertyRequests).ToString());

            if (readPropertyResponses.Count != 1)
            {
                return null;
            }

            var resObj = ((GarvevexItem) readPropertyResponses[0]).ReadObject;
            if (resObj.Attributes.Length != 1)
                return null;

            return resObj.Attributes[0].Value;
        }

        /// <summary>
        /// Same single read as the MAC-address overload, but the object reference is formatted from
        /// an instance number. The uint parameter type selects the FormatMstpReference overload.
        /// </summary>
        public override object ReadAttrValue(
            uint instanceNumber,
            GarvevexBACoid bacoid,
            ushort attributeId)
        {
            GarvevexItems readPropertyRequests = new GarvevexItems
            {
                new GarvevexItem(
                    FormatMstpReference(instanceNumber, bacoid),
                    new[] {attributeId})
            };

            var readPropertyResponses = GarvevexItems.Deserialize(ConnectionAgent.Instance.GetServiceAdaptor()
                .ReadAttributes(readPropertyRequests).ToString());

            if (readPropertyResponses.Count != 1)
            {
                return null;
            }

            var resObj = ((GarvevexItem) readPropertyResponses[0]).ReadObject;
            if (resObj.Attributes.Length != 1)
                return null;

            return resObj.Attributes[0].Value;
        }

        /// <summary>
        /// Returns an empty result without any request when no objects are given. Otherwise it
        /// groups objects into requests totalling at most 200 attribute ids where possible. For
        /// objects with 120, 90 and 50 ids, the first request carries the 120 one, because 120 + 90
        /// = 210 exceeds the limit. The 90 and 50 ones (140) go in the final request.
        /// </summary>
        public override IDictionary<Tuple<GarvevexBACoid, ushort>, object> ReadAttrValues(
            ushort macAddress,
            IDictionary<GarvevexBACoid, IEnumerable<ushort>> attributes)
        {
            if (!attributes.Any())
            {
                return
                    new Dictionary<Tuple<GarvevexBACoid, ushort>, object>(0);
            }

            List<GarvevexItem> items = new List<GarvevexItem>();
            List<GarvevexItem> allResponseItems =
                new List<GarvevexItem>();
            int totalAttributes = 0;

            foreach (var property in attributes)
            {
                // Sends the items gathered so far before adding an object that would push the
                // total past the limit.
                if (totalAttributes +
                    property.Value.Count() > AttributeRequestCount)
                {
                    ReadAttributesRequest(items, allResponseItems);
                    totalAttributes = 0;
                    items.Clear();
                }

                items.Add(new GarvevexItem(
                    FormatMstpReference(macAddress, property.Key),
                    property.Value.ToArray()));

                totalAttributes +=
                    property.Value.Count();
            }

            // Sends whatever is left after the loop.
            if (items.Any())
            {
                ReadAttributesRequest(items, allResponseItems);
                totalAttributes = 0;
                items.Clear();
            }

            Dictionary<Tuple<GarvevexBACoid, ushort>, object> retVal =
                new Dictionary<Tuple<GarvevexBACoid, ushort>, object>();
            // The object for each response is parsed from its own reference string, so results do
            // not depend on response order. A repeated object and attribute pair keeps the last
            // value.
            foreach (var resValue in allResponseItems)
            {
                var resObj = resValue.ReadObject;

                GarvevexBACoid bacoid = ParseBACoidFromMstpReference(
                    resObj.ReferenceString.Substring(
                        resObj.ReferenceString.IndexOf(
                            MstpReferencePrefix)));
                foreach (var prop in resObj.Attributes)
                {
                    retVal[Tuple.Create(bacoid, prop.IdNumber)] = prop.Value;
                }
            }

            return retVal;
        }

        /// <summary>
        /// Sends one request built from the given items and appends every deserialized response
        /// item to the shared list.
        /// </summary>
        private void ReadAttributesRequest(
            IEnumerable<GarvevexItem> items,
            List<GarvevexItem> allResponseItems)
        {
            GarvevexItems request = new GarvevexItems();
            items.ForEach(item => request.Add(item));

            foreach (GarvevexItem resItem in GarvevexItems.Deserialize(ConnectionAgent.Instance.GetServiceAdaptor().
                ReadAttributes(request).ToString()))
            {
                allResponseItems.Add(resItem);
            }
        }

        /// <summary>
        /// Keeps only entries for the child list attribute. Because that attribute id is fixed,
        /// each object appears once and ToDictionary meets no duplicate keys.
        /// </summary>
        public override IDictionary<GarvevexBACoid, IEnumerable<GarvevexBACoid>>
            GetSabDeviceBACoidToChildListBACoids(
                IDictionary<Tuple<GarvevexBACoid, ushort>, object>
                    propertyData)
        {
            return
                propertyData.Where(IsChildList)
                    .ToDictionary(entry => entry.Key.Item1, GetChildListBACoids);
        }

        private static bool IsChildList(
            KeyValuePair<Tuple<GarvevexBACoid, ushort>, object> entry)
        {
            return entry.Key.Item2 == (ushort) ClassAttr.ATTR_Loop_Interface_Childlist;
        }

        /// <summary>
        /// A value that is not a collection yields an empty sequence, and non-collection entries
        /// are skipped. Selection is deferred, so a bad entry throws from GetChildListOid only when
        /// the result is enumerated.
        /// </summary>
        private static IEnumerable<GarvevexBACoid> GetChildListBACoids(
            KeyValuePair<Tuple<GarvevexBACoid, ushort>, object> entry)
        {
            return
                entry.Value is GarvevexCollection
                    ? ((GarvevexCollection) entry.Value).OfType<GarvevexCollection>()
                    .Select(GetChildListOid)
                    : Enumerable.Empty<GarvevexBACoid>();
        }

        /// <summary>
        /// Asks every child of every device for attribute 797. Add throws if the same child object
        /// is listed under two devices. Each result keeps the child's instance number and takes its
        /// class from the returned enum's ElementId: a child with instance 7 and ElementId E maps
        /// to class E, instance 7.
        /// </summary>
        public override
            IDictionary<GarvevexBACoid, GarvevexBACoid>
            GetSabChildListBACoidToJalberioBACoid(ushort macAddress,
                IDictionary<GarvevexBACoid, IEnumerable<GarvevexBACoid>> sabDeviceBACoidToChildListBACoids)
        {
            var PROP_MEC_DEVICE_OBJECT_IDENTIFIER =
                    new ushort[] {797};

            IDictionary<GarvevexBACoid, IEnumerable<ushort>> childListBACoidsToReferenceProperty = new
                Dictionary<GarvevexBACoid, IEnumerable<ushort>>();

            foreach (var entry in sabDeviceBACoidToChildListBACoids)
            {
                foreach (var childListBACoid in entry.Value)
                {
                    childListBACoidsToReferenceProperty.Add(childListBACoid,
                            PROP_MEC_DEVICE_OBJECT_IDENTIFIER);
                }
            }

            return ReadAttrValues(macAddress, childListBACoidsToReferenceProperty)
                .ToDictionary(
                            entry => entry.Key.Item1,
                            entry => new GarvevexBACoid(
                                (ClassId)
                                ((CustomSerializableGarvevexEnum)(entry.Value)).ElementId,
                                entry.Key.Item1.Instance));
        }

        /// <summary>
        /// Needs exactly five colon-separated fields. The fourth is the class number and the fifth
        /// the instance, so "a:b:c:12:34" gives class 12, instance 34. Non-numeric fields make
        /// Parse throw FormatException.
        /// </summary>
        private static GarvevexBACoid ParseBACoidFromMstpReference(
            string mstpReference)
        {
            var split = mstpReference.Split(':');
            if (split.Length != 5)
            {
                throw new ArgumentException(
                    "mstpReference is not formatted as a valid MSTP reference");
            }

            return new GarvevexBACoid(
                (ClassId) ushort.Parse(split[3]),
                uint.Parse(split[4]));
        }
    }
}
