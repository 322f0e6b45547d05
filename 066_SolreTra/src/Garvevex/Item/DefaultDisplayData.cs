/*
 * Display metadata for data types with no specialised subclass, which DisplayData.FromBACnetValue
 * returns in its default branch. It holds only the shared fields, leaves minimum, maximum and
 * extra data unknown, and its ToBACnetValue writes just those shared fields.
 */
using System;
using SolreTra.Garvevex.BACnet;

namespace SolreTra.Garvevex.Item
{
    [CLSCompliant(false)]
    public class DefaultDisplayData : DisplayData, IEquatable<DefaultDisplayData>
    {
        public DefaultDisplayData(DataType dataType, BitString attributeProps, string label)
            : this(dataType, attributeProps, label, AttributeCategory.Unknown)
        {
        }

        public DefaultDisplayData(DataType dataType, BitString attributeProps, string label, AttributeCategory category)
            : base(attributeProps, label, category, dataType, UnknownMinimum, UnknownMaximum, UnknownExtra)
        {
        }

        public override BACnetValue ToBACnetValue()
        {
            DisplayDataUnion displayDataUnion = new DisplayDataUnion();
            ToBACnetValue(displayDataUnion);
            return displayDataUnion.ToBACnetValue();
        }

        /// <summary>
        /// Uses the base field comparison; Equals(object) and GetHashCode come from DisplayData.
        /// </summary>
        public bool Equals(DefaultDisplayData other)
        {
            return other != null && base.Equals(other);
        }
    }
}
