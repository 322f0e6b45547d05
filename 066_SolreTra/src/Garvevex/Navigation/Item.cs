/*
 * Holds the immutable metadata of one node in the object tree and converts it to and from a BACnet
 * byte stream. Values enter only through the constructors. Every constructor except the
 * parameterless one ends in the fifteen-argument constructor that assigns the fields, and the
 * public setters exist but throw NotSupportedException when called. Encode writes the fields in a
 * fixed order, then an optional context-tagged ParentInfo, then any number of context-tagged
 * attribute pairs, and Decode must read them back in exactly that order. The graphic fields are
 * never encoded, compared or hashed, so only instances built with the eighteen-argument
 * constructor carry them.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Text;
using System.Xml.Serialization;

using SolreTra.Garvevex.BACnet;
using SolreTra.GarvevexIII.Constants;

namespace SolreTra.Garvevex.Navigation
{
    /// <summary>
    /// Represents the metadata for an item in the garvevex object tree.
    /// </summary>
    public class Item : IEquatable<Item>, IBACnetEncodable<Item>
    {
        #region Data Members

        /// <summary>
        /// Context tag number that frames the optional ParentInfo in the encoding; Decode peeks for
        /// an opening tag with this number to decide whether a ParentInfo follows.
        /// </summary>
        private const byte TagParentInfo = 1;
        /// <summary>
        /// Context tag number that frames each attribute pair separately; Decode keeps reading
        /// pairs while the next element is an opening tag with this number.
        /// </summary>
        private const byte TagAttributeIdValueList = 3;

        private readonly ObjectIdentifier bacnetObjectIdentifier;
        private readonly ClassCategory classCategory;
        private readonly ClassId classId;
        private readonly bool isExtension;
        private readonly bool isInternal;
        private readonly uint majorVersion;
        private readonly uint minorVersion;
        private readonly ObjectCategory objectCategory;
        private readonly ObjectIdentifier parentBACnetObjectIdentifier;
        private readonly ItemIdentifier reference;
        private readonly uint sequenceNumber;
        private readonly ClassId objectType;
        private readonly string userName;

        /// <summary>
        /// Set only by the eighteen-argument constructor; these three fields play no part in
        /// Equals, GetHashCode or the BACnet encoding.
        /// </summary>
        private readonly string graphicReference;
        private readonly string graphicAlias;
        private readonly ObjectCategory graphicCategory;

        /// <summary>
        /// Null when the item has no parent context, in which case Encode writes no tag-1 block.
        /// </summary>
        private readonly ParentInfo parentInfo;
        /// <summary>
        /// The Collection wraps the list handed to the constructor rather than copying it, so that
        /// list stays live behind this item.
        /// </summary>
        private readonly Collection<AttributeIdValuePair> attributeValues;

        #endregion

        #region Construction

        /// <summary>
        /// Sets both BACnet identifiers to zero and gives the reference, user name and attribute
        /// list non-null empty values; every other field, including ParentInfo and the graphic
        /// fields, keeps its type default.
        /// </summary>
        public Item()
        {
            this.bacnetObjectIdentifier = (ObjectIdentifier)0u;
            this.parentBACnetObjectIdentifier = (ObjectIdentifier)0u;
            this.reference = new ItemIdentifier(string.Empty);
            this.userName = string.Empty;
            this.attributeValues = new Collection<AttributeIdValuePair>(new List<AttributeIdValuePair>());
        }

        /// <summary>
        /// Only constructor that sets the graphic fields; it first runs the full fifteen-argument
        /// constructor and then assigns them.
        /// </summary>
        public Item(ItemIdentifier reference, string userName,
            ClassId classId, ClassId type, ObjectIdentifier bacOid, ObjectIdentifier parentBacOid,
            ClassCategory classCategory, ObjectCategory objectCategory,
            uint majorVersion, uint minorVersion,
            bool isInternal, bool isExtension,
            uint sequence, ParentInfo parentInfo, IList<AttributeIdValuePair> attrValues,
            string graphicReference, string graphicAlias, ObjectCategory graphicCategory) :
            this(reference, userName, classId, type, bacOid, parentBacOid, classCategory, objectCategory, majorVersion, minorVersion, isInternal, isExtension, sequence, parentInfo, attrValues)
        {
            this.graphicReference = graphicReference;
            this.graphicAlias = graphicAlias;
            this.graphicCategory = graphicCategory;
        }

        /// <summary>
        /// Passes null for ParentInfo, so an item built here encodes without a tag-1 block.
        /// </summary>
        public Item(ItemIdentifier reference, string userName,
            ClassId classId, ClassId type, ObjectIdentifier bacOid, ObjectIdentifier parentBacOid,
            ClassCategory classCategory, ObjectCategory objectCategory,
            uint majorVersion, uint minorVersion,
            bool isInternal, bool isExtension,
            uint sequence, IList<AttributeIdValuePair> attrValues) :
            this(reference, userName, classId, type, bacOid, parentBacOid, classCategory, objectCategory, majorVersion, minorVersion, isInternal, isExtension, sequence, null, attrValues)
        {
        }

        /// <summary>
        /// Every other constructor except the parameterless one reaches this one, directly or
        /// through another overload.
        /// </summary>
        public Item(ItemIdentifier reference, string userName,
            ClassId classId, ClassId type, ObjectIdentifier bacOid, ObjectIdentifier parentBacOid,
            ClassCategory classCategory, ObjectCategory objectCategory,
            uint majorVersion, uint minorVersion,
            bool isInternal, bool isExtension,
            uint sequence, ParentInfo parentInfo, IList<AttributeIdValuePair> attrValues)
        {
            this.reference = reference;
            this.userName = userName;
            this.classId = classId;
            this.objectType = type;
            this.bacnetObjectIdentifier = bacOid;
            this.parentBACnetObjectIdentifier = parentBacOid;
            this.classCategory = classCategory;
            this.objectCategory = objectCategory;
            this.majorVersion = majorVersion;
            this.minorVersion = minorVersion;
            this.isInternal = isInternal;
            this.isExtension = isExtension;
            this.sequenceNumber = sequence;
            this.parentInfo = parentInfo;
            // A null attrValues becomes a new empty list, so attributeValues is never null.
            // Otherwise attrValues itself is wrapped, so Add or Remove calls later made on the
            // caller's list show up in AttributeValues, Equals and Encode.
            this.attributeValues = attrValues == null
                ? new Collection<AttributeIdValuePair>(new List<AttributeIdValuePair>())
                : new Collection<AttributeIdValuePair>(attrValues);
        }

        /// <summary>
        /// Takes the class category as a raw ushort and casts it to ClassCategory without a range
        /// check, so any number is accepted, whether or not the enum defines it.
        /// </summary>
        public Item(ItemIdentifier reference, string userName,
            ClassId classId, ClassId type, ObjectIdentifier bacOid, ObjectIdentifier parentBacOid,
            ushort classCategory, ObjectCategory objectCategory,
            uint majorVersion, uint minorVersion,
            bool isInternal, bool isExtension,
            uint sequence, IList<AttributeIdValuePair> attrValues) :
            this(reference, userName, classId, type, bacOid, parentBacOid, (ClassCategory)classCategory, objectCategory, majorVersion, minorVersion, isInternal, isExtension, sequence, attrValues)
        {
        }

        /// <summary>
        /// Same unchecked ushort cast as the overload above, but keeps the supplied ParentInfo
        /// instead of passing null.
        /// </summary>
        public Item(ItemIdentifier reference, string userName,
            ClassId classId, ClassId type, ObjectIdentifier bacOid, ObjectIdentifier parentBacOid,
            ushort classCategory, ObjectCategory objectCategory,
            uint majorVersion, uint minorVersion,
            bool isInternal, bool isExtension,
            uint sequence, ParentInfo parentInfo, IList<AttributeIdValuePair> attrValues) :
            this(reference, userName, classId, type, bacOid, parentBacOid, (ClassCategory)classCategory, objectCategory, majorVersion, minorVersion, isInternal, isExtension, sequence, parentInfo, attrValues)
        {
        }
        #endregion

        #region Public Members

        #region Property of object needed for context sensitive help

        /// <summary>
        /// Every setter in this class throws NotSupportedException when called, so values can only
        /// come from a constructor; the getters return the stored fields unchanged.
        /// </summary>
        public string GraphicReference
        {
            get { return this.graphicReference; }
            set { throw new NotSupportedException("Setter is only to support XML serialization,Setting the GraphicReference property is not supported"); }
        }

        public string GraphicAlias
        {
            get { return this.graphicAlias; }
            set { throw new NotSupportedException("Setter is only to support XML serialization,Setting the GraphicAlias property is not supported"); }
        }

        public ObjectCategory GraphicCategory
        {
            get { return this.graphicCategory; }
            set { throw new NotSupportedException("Setter is only to support XML serialization,Setting the GraphicCategory property is not supported"); }
        }

        #endregion

        #region General Members

        /// <summary>
        /// Returns the Identifier
        /// </summary>
        public ItemIdentifier Identifier
        {
            get { return this.reference; }
            set { throw new NotSupportedException("Setter is only to support XML serialization,Setting the IdString property is not supported"); }
        }

        /// <summary>
        /// Gets the UserName
        /// </summary>
        public string UserName
        {
            get { return this.userName; }
            set { throw new NotSupportedException("Setter is only to support XML serialization,Setting the UserName property is not supported"); }
        }

        /// <summary>
        /// Gets the ClassId
        /// </summary>
        public ClassId ClassId
        {
            get { return this.classId; }
            set { throw new NotSupportedException("Setter is only to support XML serialization,Setting the ClassId property is not supported"); }
        }

        /// <summary>
        /// Gets the zero-based index of the set of property enumerations for this type.
        /// This is cast it to the correct enumeration when looking up the Attribute id.
        /// This is NOT the bacnet object type.
        /// </summary>
        public ClassId BACnetObjectType
        {
            // Returns the value passed as the constructors' type argument, kept apart from
            // ClassId; Encode writes the two as separate enum values.
            get { return this.objectType; }
            set { throw new NotSupportedException("Setter is only to support XML serialization,Setting the BACnetObjectType property is not supported"); }
        }

        /// <summary>
        /// Gets the BACnet object identifier.
        /// </summary>
        public ObjectIdentifier BACnetObjectIdentifier
        {
            get { return this.bacnetObjectIdentifier; }
            set { throw new NotSupportedException("Setter is only to support XML serialization,Setting the BACnetObjectIdentifier property is not supported"); }
        }

        /// <summary>
        /// Gets the parent BACnet object identifier.
        /// </summary>
        public ObjectIdentifier ParentBACnetObjectIdentifier
        {
            get { return this.parentBACnetObjectIdentifier; }
            set { throw new NotSupportedException("Setter is only to support XML serialization,Setting the ParentBACnetObjectIdentifier property is not supported"); }
        }

        /// <summary>
        /// Gets the Garvevex Class Category.
        /// </summary>
        public ClassCategory ClassCategory
        {
            get { return this.classCategory; }
            set { throw new NotSupportedException("Setter is only to support XML serialization,Setting the ClassCategory property is not supported"); }
        }

        /// <summary>
        /// Gets the Garvevex Object Category.
        /// </summary>
        public ObjectCategory ObjectCategory
        {
            get { return this.objectCategory; }
            set { throw new NotSupportedException("Setter is only to support XML serialization,Setting the ObjectCategory property is not supported"); }
        }

        /// <summary>
        /// Gets the product definition major version.
        /// </summary>
        public uint MajorVersion
        {
            get { return this.majorVersion; }
            set { throw new NotSupportedException("Setter is only to support XML serialization,Setting the MajorVersion property is not supported"); }
        }

        /// <summary>
        /// Gets the product definition minor version.
        /// </summary>
        public uint MinorVersion
        {
            get { return this.minorVersion; }
            set { throw new NotSupportedException("Setter is only to support XML serialization,Setting the MinorVersion property is not supported"); }
        }

        /// <summary>
        /// Gets a value indicating whether the product is internal.
        /// </summary>
        public bool IsInternal
        {
            get { return this.isInternal; }
            set { throw new NotSupportedException("Setter is only to support XML serialization,Setting the IsInternal property is not supported"); }
        }

        /// <summary>
        /// Gets a value indicating whether the product is an extension to Garvevex.
        /// </summary>
        public bool IsExtension
        {
            get { return this.isExtension; }
            set { throw new NotSupportedException("Setter is only to support XML serialization,Setting the IsExtension property is not supported"); }
        }

        /// <summary>
        /// Gets the Garvevex Site Sequence Number of the node.
        /// </summary>
        public uint SequenceNumber
        {
            get { return this.sequenceNumber; }
            set { throw new NotSupportedException("Setter is only to support XML serialization,Setting the SequenceNumber property is not supported"); }
        }

        #endregion

        #region Parent Context and Attribute Values

        /// <summary>
        /// Gets the context information about the parent BACnet object.
        /// Commonly used for specifying the containing MSE(Device Master) or
        /// MSV set with a ModePoint or Command Priority object.
        /// </summary>
        public ParentInfo ParentInfo
        {
            get { return this.parentInfo; }
            set { throw new NotSupportedException("Setter is only to support XML serialization,Setting the ParentInfo property is not supported"); }
        }

        /// <summary>
        /// Builds a new read-only wrapper on every call. It reflects later changes to the
        /// underlying list but cannot change it itself, and XmlIgnore keeps it out of XML output.
        /// </summary>
        [XmlIgnore]
        public ReadOnlyCollection<AttributeIdValuePair> AttributeValues { get { return new ReadOnlyCollection<AttributeIdValuePair>(this.attributeValues); } }

        /// <summary>
        /// Exposes the mutable collection itself under the XML element name AttributeValues; pairs
        /// added or removed through it change this item's Equals result and its encoding.
        /// </summary>
        [XmlElement(ElementName = "AttributeValues")]
        public Collection<AttributeIdValuePair> SerializableAttributeValues
        {
            get { return this.attributeValues; }
            set { throw new NotSupportedException("Setter is only to support XML serialization,Setting the AttributeValues property is not supported"); }
        }

        #endregion

        /// <summary>
        /// Method to compare Item equality
        /// </summary>
        /// <param name="other"></param>
        /// <returns></returns>
        public bool Equals(Item other)
        {
            // A null argument is never equal, and the same instance is always equal without
            // comparing any fields.
            if (other == null) return false;

            if (ReferenceEquals(this, other)) return true;

            // Each field is compared in turn and the method returns false at the first mismatch;
            // the graphic fields are not compared, so two items that differ only there are equal.
            if (!other.bacnetObjectIdentifier.Equals(this.bacnetObjectIdentifier)) return false;
            // Equals with two arguments is the static object.Equals: it treats two nulls as equal,
            // a single null as unequal, and otherwise calls the first argument's Equals.
            if (!Equals(other.classCategory, this.classCategory)) return false;
            if (!Equals(other.classId, this.classId)) return false;
            if (!other.isExtension.Equals(this.isExtension)) return false;
            if (!other.isInternal.Equals(this.isInternal)) return false;
            if (other.majorVersion != this.majorVersion) return false;
            if (other.minorVersion != this.minorVersion) return false;
            if (!Equals(other.objectCategory, this.objectCategory)) return false;
            if (!other.parentBACnetObjectIdentifier.Equals(this.parentBACnetObjectIdentifier)) return false;
            if (!Equals(other.reference, this.reference)) return false;
            if (other.sequenceNumber != this.sequenceNumber) return false;
            if (!Equals(other.objectType, this.objectType)) return false;
            if (!Equals(other.userName, this.userName)) return false;
            // ParentInfo may be null on either side; two nulls count as equal here.
            if (!Equals(other.parentInfo, this.parentInfo)) return false;

            // The attribute lists are compared last, through EnumerableHelper.
            return EnumerableHelper.Equals(other.attributeValues, this.attributeValues);
        }

        /// <summary>
        /// Equals the specified obj.
        /// </summary>
        /// <param name="obj">The obj.</param>
        /// <returns></returns>
        public override bool Equals(object obj)
        {
            if (obj == null) return false;

            if (ReferenceEquals(this, obj)) return true;

            // Requires the exact runtime type Item, so an instance of a derived class never equals
            // an Item through this overload.
            if (obj.GetType() != typeof(Item)) return false;

            return Equals((Item)obj);
        }

        /// <summary>
        /// Hashes the reference and the BACnet object identifier, which Equals also compares.
        /// </summary>
        /// <returns></returns>
        public override int GetHashCode()
        {
            // Uses only the reference and the BACnet object identifier, both of which Equals
            // compares, so equal items always hash alike. Example: a reference hash of 2 and an
            // identifier hash of 5 give 2 * 397 = 794, and 794 ^ 5 = 799. In the default unchecked
            // context a large product wraps around instead of throwing.
            return ((this.reference == null ? 0 : this.reference.GetHashCode()) * 397) ^ this.bacnetObjectIdentifier.GetHashCode();
        }

        /// <summary>
        /// Convert this item into a Functional Name item if the reference path is fully qualified.
        /// </summary>
        /// <returns>The functional named item.</returns>
        public Item ToFunctionalNameItem()
        {
            // An identifier that is not fully qualified returns this same instance, not a copy.
            // Otherwise a new item is built with the fifteen-argument constructor, so its graphic
            // fields are left unset. The new item wraps this item's attribute collection, so both
            // items see the same pairs.
            if (!this.reference.IsFullyQualified)
                return this;

            // Replace the this items reference with a functional name path.
            return new Item(
                this.reference.ToFunctionalNameIdentifier(), this.userName, this.classId, this.objectType,
                this.bacnetObjectIdentifier, this.parentBACnetObjectIdentifier,
                this.classCategory, this.objectCategory,
                this.majorVersion, this.minorVersion,
                this.isInternal, this.isExtension,
                this.sequenceNumber, this.parentInfo, this.attributeValues);
        }

        #region IBACnetEncodable<Item> Members

        /// <summary>
        /// Each call returns a new stateless Encoder that forwards to this class's instance Encode
        /// and its static Decode.
        /// </summary>
        public IBACnetEncoder<Item> GetEncoder()
        {
            return new Encoder();
        }

        /// <summary>
        /// Adapter that lets generic BACnet code encode and decode Item. The item passed to Encode
        /// must not be null, because its instance method is called.
        /// </summary>
        private class Encoder : BACnetEncoder<Item>
        {
            #region IBACnetEncoder<Item> Members

            public override void Encode(Item data, BACnetWriter writer)
            {
                data.Encode(writer);
            }

            public override Item Decode(BACnetReader reader)
            {
                return Item.Decode(reader);
            }

            #endregion
        }

        #endregion

        /// <summary>
        /// Encodes into a fresh writer and returns its bytes; Decode(byte[]) reads them back.
        /// </summary>
        public byte[] Encode()
        {
            var writer = new BACnetWriter();
            Encode(writer);
            return writer.ToArray();
        }

        /// <summary>
        /// Serialize data members
        /// </summary>
        /// <param name="writer"></param>
        public void Encode(BACnetWriter writer)
        {
            // The order of the writes below is the wire format and must match Decode step for
            // step; adding, removing or moving a field on one side only shifts every later read.
            this.Identifier.Encode(writer);
            writer.WriteStringAP(this.UserName);
            writer.WriteEnumAP(this.ClassId);
            writer.WriteEnumAP(this.BACnetObjectType);

            // dummy placeholder for previously used objIndex field
            writer.WriteUnsignedAP(0);

            // Both identifiers are written as their 32-bit unsigned values, and Decode rebuilds
            // them with ObjectIdentifier.FromUInt32.
            writer.WriteUnsignedAP(this.BACnetObjectIdentifier.ToUInt32());
            writer.WriteUnsignedAP(this.ParentBACnetObjectIdentifier.ToUInt32());
            // Enums are written with WriteEnumAP, and Decode reads each one back with ReadEnum16AP
            // before casting it to its enum type.
            writer.WriteEnumAP(this.ClassCategory);
            writer.WriteEnumAP(this.ObjectCategory);
            writer.WriteUnsignedAP(this.MajorVersion);
            writer.WriteUnsignedAP(this.MinorVersion);
            writer.WriteBooleanAP(this.IsInternal);
            writer.WriteBooleanAP(this.IsExtension);
            writer.WriteUnsignedAP(this.SequenceNumber);

            // ParentInfo is written only when present, framed by opening and closing context tag
            // 1, so a null ParentInfo adds no bytes.
            if (this.parentInfo != null)
            {
                writer.WriteOpenCS(TagParentInfo);
                this.parentInfo.Encode(writer);
                writer.WriteCloseCS(TagParentInfo);
            }

            // Each pair gets its own tag-3 frame, and an empty list writes nothing. Nothing
            // follows the pairs, and the graphic fields are never written.
            foreach (AttributeIdValuePair pair in this.AttributeValues)
            {
                writer.WriteOpenCS(TagAttributeIdValueList);
                pair.Encode(writer);
                writer.WriteCloseCS(TagAttributeIdValueList);
            }
        }

        /// <summary>
        /// Helper method that returns a string containing all the headers and the headers values for the Item.
        /// </summary>
        /// <returns>A string in the following format; propertyname: value, ...</returns>
        public override string ToString()
        {
            // Builds a one-line summary of the main fields and leaves out versions, flags,
            // ParentInfo, attributes and the graphic fields. The BACnet identifiers appear as raw
            // uint values through their explicit conversion.
            var builder = new StringBuilder();
            // A null Identifier prints as an empty string; otherwise the conditional's string type
            // turns the identifier into its reference text through the implicit conversion.
            builder.Append("Ref: ").Append(this.Identifier != null ? this.Identifier : string.Empty);
            builder.Append(", UserName: ").Append(this.UserName);
            builder.Append(", ClassId: ").Append(this.ClassId);
            builder.Append(", BACnetObjectType: ").Append(this.BACnetObjectType);
            builder.Append(", BACoid: ").Append((uint)this.BACnetObjectIdentifier);
            builder.Append(", Parent Id: ").Append((uint)this.ParentBACnetObjectIdentifier);
            builder.Append(", ClassCategory: ").Append(this.ClassCategory);
            builder.Append(", ObjectCategory: ").Append(this.ObjectCategory);
            builder.Append(", Sequence: ").Append(this.SequenceNumber);
            return builder.ToString();
        }

        /// <summary>
        /// Wraps the payload in a reader and decodes one item from its start; any bytes after that
        /// item are left unread.
        /// </summary>
        public static Item Decode(byte[] payload)
        {
            return Decode(new BACnetReader(payload));
        }

        public static Item Decode(BACnetReader reader)
        {
            var identifier = ItemIdentifier.Decode(reader);
            var user = reader.ReadStringAP();

            // The class id and the object type are read as 16-bit enum values and cast without a
            // range check.
            var classId = (ClassId)reader.ReadEnum16AP();
            var objectType = (ClassId)reader.ReadEnum16AP();

            // Skipping object index
            reader.ReadUnsignedAP();

            // Both identifiers are rebuilt from the 32-bit numbers that Encode produced with
            // ToUInt32.
            var boId = ObjectIdentifier.FromUInt32(reader.ReadUnsignedAP());
            var pintId = ObjectIdentifier.FromUInt32(reader.ReadUnsignedAP());
            // attributeCategory holds the class category and is passed to the constructor in that
            // position.
            var attributeCategory = (ClassCategory)reader.ReadEnum16AP();
            var objectCategory = (ObjectCategory)reader.ReadEnum16AP();
            var majorVersion = reader.ReadUnsignedAP();
            var minorVersion = reader.ReadUnsignedAP();
            var isInternal = reader.ReadBooleanAP();
            var isExtension = reader.ReadBooleanAP();
            var sequence = reader.ReadUnsignedAP();

            ParentInfo parentInfo = null;
            // Peeking does not consume anything, so when tag 1 is absent the reader still sits at
            // the first attribute pair, or at whatever follows.
            if (reader.PeekForOpenCS(TagParentInfo))
            {
                reader.ReadOpenTag(TagParentInfo);
                parentInfo = ParentInfo.Decode(reader);
                reader.ReadCloseTag(TagParentInfo);
            }

            var attrValues = new List<AttributeIdValuePair>();
            // Collects pairs in wire order for as long as the next element opens tag 3; when none
            // are present the list stays empty, never null.
            while (reader.PeekForOpenCS(TagAttributeIdValueList))
            {
                reader.ReadOpenTag(TagAttributeIdValueList);
                var value = AttributeIdValuePair.Decode(reader);
                attrValues.Add(value);
                reader.ReadCloseTag(TagAttributeIdValueList);
            }

            // Uses the fifteen-argument constructor, so a decoded item has no graphic values.
            return new Item(identifier, user, classId, objectType, boId, pintId, attributeCategory, objectCategory,
                majorVersion, minorVersion, isInternal, isExtension, sequence, parentInfo, attrValues);
        }

        #endregion
    }
}
