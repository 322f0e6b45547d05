/*
 * Answers the attribute reads of OnlineDataRetrievalStrategy from one XML document, either passed
 * in or unzipped from a path at construction. Every read scans the root's object elements for the
 * one whose identifier data matches the requested class number and instance. It then deserializes
 * the first element under the requested property's data. Single reads throw when the object or
 * property is missing, while the batch read leaves those pairs out. The device MAC address or
 * instance number is never consulted, so every device reads the same document.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using SolreTra.Garvevex.DataAccess.DataTypes;

namespace SolreTra.Garvevex.DataAccess.LocalRequests.Compatibility
{
    /// <summary>
    /// Reads what a device holds from its application file (CAF) instead of from the device: an
    /// object is found by its object identifier (property 75), its attribute values are the
    /// property data of the CAF.
    /// </summary>
    internal class FileDataRetrievalStrategy : OnlineDataRetrievalStrategy
    {
        private const string ObjectIdentifierProperty = "75";
        private readonly XmlDocument caf;
        private readonly XmlNamespaceManager nsmgr;

        internal FileDataRetrievalStrategy(XmlDocument caf)
        {
            this.caf = caf;
            // XPath names without a prefix match only elements in no namespace, so the root's
            // namespace URI is bound to a prefix that every query below uses.
            nsmgr = new XmlNamespaceManager(caf.NameTable);
            nsmgr.AddNamespace("jalberio", caf.DocumentElement.NamespaceURI);
        }

        /// <summary>Reads the (zipped) CAF of a path; the second value is not used.</summary>
        internal FileDataRetrievalStrategy(string cafPath, string unused)
            : this(Load(cafPath))
        {
        }

        private static XmlDocument Load(string cafPath)
        {
            // With no resolver, loading does not fetch external DTDs or entities referenced by the
            // document.
            var doc = new XmlDocument { XmlResolver = null };
            CafFileUtilities.UnzipCaf(cafPath, doc);
            return doc;
        }

        /// <summary>The texts of the nodes each XPath query selects in the CAF.</summary>
        internal Dictionary<string, List<string>> QueryCafValues(string cafPath, List<string> queries)
        {
            // Distinct keeps ToDictionary from throwing on a repeated query; a query that selects
            // nothing maps to an empty list.
            return queries.Distinct().ToDictionary(query => query,
                query => caf.SelectNodes(query, nsmgr).Cast<XmlNode>().Select(node => node.InnerText).ToList());
        }

        private XmlNode FindObject(GarvevexBACoid bacoid)
        {
            foreach (XmlNode obj in caf.DocumentElement.SelectNodes("jalberio:object", nsmgr))
            {
                // A match needs the data element's id attribute to equal the class number and its
                // trimmed text to equal the instance: class 3, instance 12 matches <x id="3"> 12
                // </x>. The first matching object wins.
                XmlNode id = obj.SelectSingleNode("jalberio:property[@id='" + ObjectIdentifierProperty + "']/jalberio:data/*", nsmgr);
                if (id != null && id.Attributes["id"] != null && id.Attributes["id"].Value == bacoid.ClassNumber.ToString()
                    && id.InnerText.Trim() == bacoid.Instance.ToString())
                    return obj;
            }
            return null;
        }

        private object Value(GarvevexBACoid bacoid, ushort attributeId)
        {
            XmlNode obj = FindObject(bacoid);
            // A missing object and a missing property both reach the same exception below.
            XmlNode value = obj?.SelectSingleNode("jalberio:property[@id='" + attributeId + "']/jalberio:data/*", nsmgr);
            if (value == null)
                throw new ApplicationException(string.Format("The CAF holds no attribute {0} of object {1}.", attributeId, bacoid));
            return CustomSerializableObject.DeserializeGarvevexValue(new XmlNodeReader(value));
        }

        /// <summary>
        /// The addressing argument is ignored in both overloads; only the object and attribute
        /// select the value.
        /// </summary>
        public override object ReadAttrValue(ushort macAddress, GarvevexBACoid bacoid, ushort attributeId)
        {
            return Value(bacoid, attributeId);
        }

        public override object ReadAttrValue(uint instanceNumber, GarvevexBACoid bacoid, ushort attributeId)
        {
            return Value(bacoid, attributeId);
        }

        public override IDictionary<Tuple<GarvevexBACoid, ushort>, object> ReadAttrValues(ushort macAddress, IDictionary<GarvevexBACoid, IEnumerable<ushort>> attributes)
        {
            var values = new Dictionary<Tuple<GarvevexBACoid, ushort>, object>();
            foreach (var entry in attributes)
                foreach (ushort attributeId in entry.Value)
                {
                    // FindObject runs for every attribute, so each pair rescans the objects.
                    XmlNode obj = FindObject(entry.Key);
                    XmlNode value = obj?.SelectSingleNode("jalberio:property[@id='" + attributeId + "']/jalberio:data/*", nsmgr);
                    // Absent values are skipped rather than thrown, so callers must expect missing
                    // keys.
                    if (value != null)
                        values[Tuple.Create(entry.Key, attributeId)] = CustomSerializableObject.DeserializeGarvevexValue(new XmlNodeReader(value));
                }
            return values;
        }
    }
}
