using System;
using System.Xml;

namespace SolreTra.GarvevexIII.MoiConversions
{
    /// <summary>
    /// Convert MOI file to BAcnetObject or Properties
    /// </summary>
    internal class XmltoClass
    {
        /// <summary>
        /// Class ids from 0 to 1024 are stored; larger ids are skipped.
        /// </summary>
        const int MAX_CLASS = 1025;
        public static XmlNamespaceManager nsmgr;

        /// <summary>
        /// Converts the specified class declaration MOI to a BACnet object containing an array of properties
        /// </summary>
        /// <param name="doc">The document MOI containtng the object class declaration</param>
        /// <returns>an array of BacnetProp with at the index of the object class id</returns>
        public static BACNetClass[] XmlToClassTable(XmlDocument doc)
        {
            BACNetClass[] classTable = new BACNetClass[MAX_CLASS];
            XmlNode root = doc.DocumentElement;
            // The namespace manager is static, so XmlToClassInstance reuses the one bound to the
            // last document loaded here.
            nsmgr = new XmlNamespaceManager(doc.NameTable);
            nsmgr.AddNamespace("ns", root.NamespaceURI);
            // Every element child of the root must carry a numeric id attribute; a missing one throws.
            foreach (XmlNode n in root)
            {
                if (n.NodeType != XmlNodeType.Element)
                    continue;
                int i = Convert.ToInt32(n.Attributes["id"].Value);
                if (i < MAX_CLASS)
                    classTable[i] = new BACNetClass(n);
            }
            return classTable;
        }

        /// <summary>
        /// Convert an instance (MOI) to an Object
        /// </summary>
        /// <param name="doc">The doc.</param>
        /// <param name="classId">The class identifier.</param>
        /// <returns>A BACnetObject</returns>
        public static BACNetClass XmlToClassInstance(XmlDocument doc, int classId)
        {
            BACNetClass classInstance = null;
            XmlNode root = doc.DocumentElement;
            if(nsmgr == null)
            {
                nsmgr = new XmlNamespaceManager(doc.NameTable);
                nsmgr.AddNamespace("ns", root.NamespaceURI);
            }
            // The class id is matched by XPath in the "ns" namespace of the document root.
            XmlNode classNode = root.SelectSingleNode("./ns:objectClass[@id=\"" + classId + "\"]", nsmgr);
            if (classNode != null)
            {
                classInstance = new BACNetClass(classNode);
            }
            return classInstance;
        }

        /// <summary>
        /// Gets a class property
        /// </summary>
        /// <param name="classId">The class identifier.</param>
        /// <param name="attrId">The attribute identifier.</param>
        /// <param name="classTable">The class table.</param>
        /// <returns> BACnetProp</returns>
        public static BACNetProp GetClassProperty(int classId, int attrId, BACNetClass[] classTable)
        {
            if (classId < 0)
                return null;

            // A classId of 1025 or more throws IndexOutOfRange.
            BACNetClass alClass = classTable[classId];
            if (alClass == null)
                return null;

            BACNetProp strucProp = new BACNetProp(attrId);
            // BinarySearch needs Properties sorted by attribute id.
            int prop = alClass.Properties.BinarySearch(strucProp);
            if (prop > -1)
                return alClass.Properties[prop];
            else
                return GetClassProperty(alClass.SuperClassId, attrId, classTable);
        }

        /// <summary>
        /// Gets the type from string.
        /// </summary>
        /// <param name="type">The type.</param>
        /// <returns> BACnetType</returns>
        public static BACNetType GetTypeFromString(string type)
        {
            BACNetType t = BACNetType.None;
            // Unknown type names give None.
            switch (type.ToLower())
            {
                case "string":
                    t = BACNetType.String;
                    break;
                case "boolean":
                    t = BACNetType.Boolean;
                    break;
                case "unsignedlong":
                    t = BACNetType.ULong;
                    break;
                case "unsignedshort":
                    t = BACNetType.UShort;
                    break;
                case "unsignedbyte":
                    t = BACNetType.Byte;
                    break;
                case "long":
                    t = BACNetType.Long;
                    break;
                case "short":
                    t = BACNetType.Short;
                    break;
                case "numeric":
                    t = BACNetType.Numeric;
                    break;
                case "float":
                    t = BACNetType.Float;
                    break;
                case "double":
                    t = BACNetType.Double;
                    break;
                case "hexbinary":
                    t = BACNetType.OctetString;
                    break;
                case "bits":
                    t = BACNetType.BitString;
                    break;
                case "enum":
                    t = BACNetType.Enum;
                    break;
                case "date":
                    t = BACNetType.Date;
                    break;
                case "time":
                    t = BACNetType.Time;
                    break;
                case "bacoid":
                    t = BACNetType.BACoid;
                    break;
                case "oid":
                    t = BACNetType.Oid;
                    break;
                case "listof":
                    t = BACNetType.ListOf;
                    break;
                case "array":
                    t = BACNetType.Array;
                    break;
                case "struct":
                    t = BACNetType.Struct;
                    break;
                case "list":
                    t = BACNetType.List;
                    break;
                case "attrref":
                    t = BACNetType.AttrReference;
                    break;
                case "objref":
                    t = BACNetType.ObjReference;
                    break;
            }
            return t;
        }
    }
}
