/*
 * Holds one property read from an XML node: an integer id from the id attribute, a type resolved
 * from the type attribute, and a UniqueProperty built from the ns:uniqueProp child using that
 * type. Instances sort by id alone.
 */
using SolreTra.GarvevexIII.Constants;
using System;
using System.Xml;

namespace SolreTra.GarvevexIII.MoiConversions
{
    internal class BACNetProp : IComparable<BACNetProp>
    {
        public BACNetProp (XmlNode propNode)
        {
            this.AttrId = Convert.ToInt32 (propNode.Attributes["id"].Value);
            this.Type = XmltoClass.GetTypeFromString (propNode.Attributes["type"].Value);
            this.UniqueProperty = new UniqueProperty (propNode.SelectSingleNode ("ns:uniqueProp", XmltoClass.nsmgr), this.Type);
        }

        /// <summary>
        /// Sets only the id, so Type keeps its default value and UniqueProperty stays null.
        /// </summary>
        public BACNetProp (int attrId)
        {
            this.AttrId = attrId;
        }

        public BACNetType Type { get; private set; }

        public UniqueProperty UniqueProperty { get; private set; }

        public int  AttrId { get; private set; }

        /// <summary>
        /// Two instances with equal ids compare as equal even when their types differ.
        /// </summary>
        public int CompareTo (BACNetProp other)
        {
            return this.AttrId.CompareTo (other.AttrId);
        }
    }
}
