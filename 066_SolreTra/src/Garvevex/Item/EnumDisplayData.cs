/*
 * Display data for enumerated attributes: adds an enum set and its size to the common fields kept
 * by DisplayData. The constructors chain to the longest one, which fills in DefaultSetSize and
 * UnknownExtra when they are omitted. It always passes DataType.Enum with unknown minimum and
 * maximum. ToBACnetValue lets the base fill a default union, then writes the set into slot DD1 and
 * the size into DD2.
 */
using System;
using SolreTra.Garvevex.BACnet;
using SolreTra.GarvevexIII.Constants;

namespace SolreTra.Garvevex.Item
{
    /// <summary>
    /// This class represents the display data structure for Enumerated data types
    /// </summary>
    [CLSCompliant(false)]
    public class EnumDisplayData : DisplayData, IEquatable<EnumDisplayData>
    {
        private const DataType MyDataType = DataType.Enum;

        /// <summary>
        /// Same value the union reports when its size slot is not enumerated.
        /// </summary>
        public const ushort DefaultSetSize = 0xFFFF;
        public const EnumSets UnknownSet = EnumSets.Unknown;

        private readonly EnumSets enumSet;
        private readonly ushort enumSetSize;

        public EnumDisplayData(BitString attributeProps, string label, AttributeCategory category, EnumSets enumSet)
            : this(attributeProps, label, category, enumSet, DefaultSetSize)
        {}

        public EnumDisplayData(BitString attributeProps, string label, AttributeCategory category,
                               EnumSets enumSet, ushort enumSetSize)
            : this (attributeProps, label, category, enumSet, enumSetSize, UnknownExtra)
        {}

        public EnumDisplayData(BitString attributeProps, string label, AttributeCategory category, 
                               EnumSets enumSet, ushort enumSetSize, BACnetValue extra)
            : base(attributeProps, label, category, MyDataType, UnknownMinimum, UnknownMaximum, extra)
        {
            this.enumSet = enumSet;
            this.enumSetSize= enumSetSize;
        }

        public override BACnetValue ToBACnetValue()
        {
            var union = new DisplayDataUnion();
            ToBACnetValue(union);
            // These come after the base call, so the set and size take slots DD1 and DD2 whatever
            // the base left there.
            union.EnumSet = enumSet;
            union.EnumSetSize = enumSetSize;
            return union.ToBACnetValue();
        }

        public EnumSets EnumSet
        { get { return enumSet; } }

        public ushort EnumSetSize
        { get { return enumSetSize; } }

        public override bool IsEnumDisplayData
        { get { return true; } }

        public override EnumDisplayData ToEnumDisplayData()
        {
            return this;
        }

        /// <summary>
        /// Equal only when the base fields, the set and the size all match; a null argument gives
        /// false.
        /// </summary>
        public bool Equals(EnumDisplayData other)
        {
            if (other == null) return false;
            if (!base.Equals(other)) return false;
            if (!object.Equals(enumSet, other.enumSet)) return false;
            if (!object.Equals(enumSetSize, other.enumSetSize)) return false;
            return true;

        }

        public override bool Equals(object obj)
        {
            if (ReferenceEquals(this, obj)) return true;
            // 'as' turns any other type into null, which the typed overload rejects.
            return Equals(obj as EnumDisplayData);
        }

    }

}
