using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using SolreTra.Garvevex.BACnet;
using SolreTra.Garvevex.Navigation;
using SolreTra.GarvevexIII.Constants;
using SolreTra.GarvevexIII.CoreXmlDatatypes;

namespace SolreTra.Garvevex.TailoredSummary
{
    using Item = SolreTra.Garvevex.Navigation.Item;


    /// <summary>
    /// Describes an item in a cell of a <see cref="TailoredSummaryTable"/>.
    /// </summary>
    public class TailoredSummaryCell : ITailoredSummaryItem, IEquatable<TailoredSummaryCell>
    {
        /// <summary>
        /// The string and attribute compare encode field size.  Expected to improve performance for parser.
        /// </summary>
        const int FixedSizeString = 5;   //  0x5XX   length over 255  +  0x4 Character set

        private const int FixedSizeAttribute = 5;    //  0x6XX  length over 255  + 0x10 UNSIGNED datatype

        /// <summary>
        /// The tag for an attribute to display in the cell
        /// </summary>
        const byte TagAttribute = 3;

        /// <summary>
        /// The tag for an open tag for the cell details
        /// </summary>
        const byte TagCellDetails = 4;

        /// <summary>
        /// The tag for the optional class version for the cell.
        /// </summary>
        private const byte TagCellClassVersion = 5;

        /// <summary>
        /// The tag for the multiple result of the cell.
        /// </summary>
        const byte TagCellMultipleResult = 6;

        /// <summary>
        /// The tag for the error cell.
        /// </summary>
        const byte TagCellError = 9;

        /// <summary>
        /// The tag for the Fully Qualified Reference if there is a Cell error
        /// </summary> 
        const byte TagFqrInError = 1;
        #region properties

        /// <summary>
        /// This is empty when the cell was decoded without a details block.
        /// </summary>
        public string FullyQualifiedReference { get; private set; }

        /// <summary>
        /// Name of the Point.
        /// </summary>
        public string UserName { get; private set; }

        /// <summary>
        /// The type of node for the value.
        /// </summary>
        public nodeType NodeType { get; private set; }

        /// <summary>
        /// The id of the attribute being displayed.
        /// </summary>
        public ClassAttr AttributeId { get; private set; }

        /// <summary>
        /// The class id of the root item.
        /// </summary>
        public ClassId ClassId { get; private set; }

        /// <summary>
        /// The hierarchy class id of the root item.
        /// </summary>
        public ClassId BACnetClassId { get; private set; }

        /// <summary>
        /// The class version string.  
        /// </summary>
        /// <value>Only those classes that defined the version attribute can return a value.
        /// Class version is an optional element.
        /// The version attribute value will be '2.0.0' or '1.1.0' for example if defined by the class.</value>
        public string ClassVersion { get; private set; }

        /// <summary>
        /// This cell produced a hierarchy response.  The response is the embedded items.
        /// </summary>
        public ReadOnlyCollection<Item> MultipleResult { get; private set; }

        #endregion properties

        #region constructors
        /// <summary>
        /// Constructs instance with just the <see cref="ClassAttr" /> set.
        /// </summary>
        /// <param name="attribute">The 13-bit attribute code.</param>
        public TailoredSummaryCell(ClassAttr attribute)
            : this(string.Empty, string.Empty, attribute, ClassId.Invalid, ClassId.Invalid, nodeType.@object)
        {
        }

        /// <summary>
        /// Constructs instance with the values defined by the class attribute and the point details.
        /// </summary>
        /// <param name="reference">The fully qualified reference of the point.</param>
        /// <param name="userName">The name of the point.</param>
        /// <param name="attribute">The 13-bit attribute code.</param>
        /// <param name="classId">The 13-bit class of the item.</param>
        /// <param name="bacnetClassId">The 13-bit BACnet class of the item.</param>
        /// <param name="nodeType">The type of this cell.</param>
        public TailoredSummaryCell(string reference, string userName, ClassAttr attribute, ClassId classId, ClassId bacnetClassId, nodeType nodeType)
        {
            FullyQualifiedReference = reference;
            UserName = userName;
            AttributeId = attribute;
            ClassId = classId;
            BACnetClassId = bacnetClassId;
            NodeType = nodeType;
        }

        /// <summary>
        /// Constructs instance with just the <see cref="ClassAttr" /> and version set.
        /// </summary>
        /// <param name="reference">The fully qualified reference of the point.</param>
        /// <param name="userName">The name of the point.</param>
        /// <param name="attribute">The 13-bit attribute code.</param>
        /// <param name="classId">The 13-bit class of the item.</param>
        /// <param name="bacnetClassId">The 13-bit BACnet class of the item.</param>
        /// <param name="nodeType">The type of this cell.</param>
        /// <param name="version">The class version string.</param>
        public TailoredSummaryCell(string reference, string userName, ClassAttr attribute, ClassId classId, ClassId bacnetClassId, nodeType nodeType, string version)
        {
            FullyQualifiedReference = reference;
            UserName = userName;
            AttributeId = attribute;
            ClassId = classId;
            BACnetClassId = bacnetClassId;
            NodeType = nodeType;
            ClassVersion = version;
        }


        /// <summary>
        /// Constructs instance with just the <see cref="ClassAttr" /> and version set.
        /// </summary>
        /// <param name="reference">The fully qualified reference of the point.</param>
        /// <param name="userName">The name of the point.</param>
        /// <param name="attribute">The 13-bit attribute code.</param>
        /// <param name="classId">The 13-bit class of the item.</param>
        /// <param name="bacnetClassId">The 13-bit BACnet class of the item.</param>
        /// <param name="theNodeType">The type of this cell.</param>
        public TailoredSummaryCell(string reference, string userName, ClassAttr attribute, ClassId classId, ClassId bacnetClassId, string theNodeType)
            : this(reference, userName, attribute, classId, bacnetClassId, Enumeration.ParseText<nodeType>(theNodeType, true, nodeType.@object))
        {
        }

        /// <summary>
        /// Constructs instance with a <see cref="Item" /> set.
        /// </summary>
        /// <param name="multipleResult">The child items result.</param>
        public TailoredSummaryCell(IList<Item> multipleResult)
            : this(string.Empty, string.Empty, ClassAttr.H, ClassId.Invalid, ClassId.Invalid, nodeType.@object)
        {
            // ReadOnlyCollection wraps the caller's list rather than copying it, so later changes
            // to that list show through. A null list throws ArgumentNullException.
            MultipleResult = new ReadOnlyCollection<Item>(multipleResult);
        }

        /// <summary>
        /// Constructs instance with a <see cref="Item" /> set and the attribute.
        /// </summary>
        /// <param name="multipleResult">The child items result.</param>
        /// <param name="attribute">The 13-bit attribute code.</param>
        public TailoredSummaryCell(IList<Item> multipleResult, ClassAttr attribute)
            : this(string.Empty, string.Empty, attribute, ClassId.Invalid, ClassId.Invalid, nodeType.@object)
        {
            MultipleResult = new ReadOnlyCollection<Item>(multipleResult);
        }

        /// <summary>
        /// Construct error instance for this cell.
        /// </summary>
        /// <param name="err">The encountered error.</param>
        public TailoredSummaryCell(error err)
            : this(string.Empty, string.Empty, ClassAttr.H, ClassId.Invalid, ClassId.Invalid, nodeType.@object)
        {
            // Error cells carry ClassAttr.H and no class or node details.
            Error = err;
        }

        /// <summary>
        /// Construct error instance for this cell.
        /// </summary>
        /// <param name="reference">Fully Qualified path of the cell that generated the error</param>
        /// <param name="err">The encountered error.</param>
        public TailoredSummaryCell(string reference, error err)
            : this(reference, string.Empty, ClassAttr.H, ClassId.Invalid, ClassId.Invalid, nodeType.@object)
        {
            Error = err;
        }
        #endregion constructors

        #region encode decode methods

        /// <summary>
        /// Calculate the maximum number of bytes needed to encode the details of this area
        /// </summary>
        /// <returns>The maximum number of bytes needed to encode the details of this area</returns>
        public int MaxEncodeSize()
        {
            // This counts five fixed 5-byte fields (25 bytes) plus the tagged sizes of the
            // reference and the user name.
            return FixedSizeAttribute +
                TaggedValue.CalculateSize(FullyQualifiedReference) +
                FixedSizeAttribute +
                TaggedValue.CalculateSize(UserName) +
                3 * FixedSizeAttribute;
        }

        /// <summary>
        /// Encodes the data to messages to be exchanged with the Garvevex Application and Data Servers via the provided BACnetWriter
        /// </summary>
        /// <param name="writer">The BACnetWriter to encode the data to</param>
        public void Encode(BACnetWriter writer)
        {
            // Error takes precedence over every other field: a cell holding both an error and
            // child items encodes only the error, and Decode checks for the error form first to
            // match.
            if (Error != null)
            {
                writer.WriteOpenCS(TagCellError);
                if (!string.IsNullOrEmpty(FullyQualifiedReference))
                {
                    writer.WriteStringCS(FullyQualifiedReference, TagFqrInError);      // [1] The Fully Qualified Reference if there is a cell error 
                }
                Error.Encode(writer);
                writer.WriteCloseCS(TagCellError);
            }
            else if (MultipleResult != null && MultipleResult.Count >= 1)
            {
                writer.WriteOpenCS(TagCellMultipleResult);
                foreach (var item in MultipleResult)
                {
                    item.Encode(writer);
                }
                writer.WriteCloseCS(TagCellMultipleResult);
            }
            else
            {
                writer.WriteEnumCS((ushort)AttributeId, TagAttribute);
                // The reference must not be null here, or Length throws. An empty reference omits
                // the details block, so Decode rebuilds the cell with an empty name,
                // ClassId.Invalid for both class ids and nodeType.@object.
                if (FullyQualifiedReference.Length != 0)
                {
                    // The field order inside the details block must match Decode exactly:
                    // reference, name, class id, BACnet class id, node type text, then the
                    // optional version under context tag 5.
                    writer.WriteOpenCS(TagCellDetails);
                    writer.WriteStringAP(FullyQualifiedReference);
                    writer.WriteStringAP(UserName);
                    writer.WriteEnumAP((int)ClassId);
                    writer.WriteEnumAP((int)BACnetClassId);
                    writer.WriteStringAP(NodeType.ToString());
                    if (!string.IsNullOrEmpty(ClassVersion))
                    {
                        // The version is context-tagged so the reader can detect it by peeking
                        // before the closing tag.
                        writer.WriteStringCS(ClassVersion, TagCellClassVersion);
                    }
                    writer.WriteCloseCS(TagCellDetails);
                }
            }
        }

        /// <summary>
        /// Decodes the next data structure to messages to be exchanged with the Garvevex Application and Data Servers
        /// using the provided reader
        /// </summary>
        /// <param name="reader">The reader containing the encoded data</param>
        /// <returns>An instance of the TailoredSummaryCell class containing the decoded data</returns>
        public static TailoredSummaryCell Decode(BACnetReader reader)
        {
            var fqr = string.Empty;
            var name = string.Empty;
            var classId = ClassId.Invalid;
            var bacnetClassId = ClassId.Invalid;
            var classVersion = string.Empty;
            IList<Item> multipleResult = new List<Item>();

            if (reader.PeekForOpenCS(TagCellError))
            {
                reader.ReadOpenTag(TagCellError);
                // The reference inside an error block is optional and is only present when context
                // tag 1 comes before the error data.
                if (reader.PeekAtTagNumberCS() == TagFqrInError)
                {
                    fqr = reader.ReadStringCS(TagFqrInError);
                }
                var err = error.Decode(reader);
                reader.ReadCloseTag(TagCellError);
                return new TailoredSummaryCell(fqr, err);
            }

            // The multiple-result form carries no attribute on the wire, so the decoded cell
            // always gets ClassAttr.H, whatever attribute the encoded cell held.
            if (reader.PeekForOpenCS(TagCellMultipleResult))
            {
                reader.ReadOpenTag(TagCellMultipleResult);
                // Items are read until the closing tag 6. An empty block yields a cell with an
                // empty list, which later re-encodes as a plain attribute cell.
                while (!reader.PeekForCloseCS(TagCellMultipleResult))
                {
                    multipleResult.Add(Item.Decode(reader));
                }
                reader.ReadCloseTag(TagCellMultipleResult);
                return new TailoredSummaryCell(multipleResult);
            }

            // Every non-error, non-multiple cell starts with the attribute under context tag 3,
            // and the details block that follows is optional.
            var attribute = (ClassAttr)reader.ReadEnumCS(TagAttribute);
            var type = nodeType.@object;
            if (reader.PeekForOpenCS(TagCellDetails))
            {
                reader.ReadOpenTag(TagCellDetails);
                fqr = reader.ReadStringAP();
                name = reader.ReadStringAP();
                classId = (ClassId)reader.ReadEnumAP();
                bacnetClassId = (ClassId)reader.ReadEnumAP();
                // The node type travels as its enum name and is parsed back from that text, with
                // nodeType.@object passed as the default.
                type = Enumeration.ParseText<nodeType>(reader.ReadStringAP(), true, nodeType.@object);

                // The version is written only when non-empty, so a decoded cell without one gets
                // string.Empty. Cells built without a version get null instead.
                if (reader.PeekAtTagNumberCS() == TagCellClassVersion)
                {
                    classVersion = reader.ReadStringCS(TagCellClassVersion);
                }
                reader.ReadCloseTag(TagCellDetails);
            }
            return new TailoredSummaryCell(fqr, name, attribute, classId, bacnetClassId, type, classVersion);
        }
        #endregion encode decode methods

        #region IEquatable

        /// <summary>
        /// ClassVersion and MultipleResult are not compared, so cells that differ only in those are
        /// equal.
        /// </summary>
        public bool Equals(TailoredSummaryCell other)
        {
            if (ReferenceEquals(other, null)) { return false; }
            if (ReferenceEquals(this, other)) { return true; }
            return Equals(other.FullyQualifiedReference, FullyQualifiedReference)
                && Equals(other.UserName, UserName)
                && Equals(other.NodeType, NodeType)
                && Equals(other.AttributeId, AttributeId)
                && Equals(other.ClassId, ClassId)
                && Equals(other.BACnetClassId, BACnetClassId)
                && Equals(other.Error, Error);
        }

        public override bool Equals(object obj)
        {
            if (ReferenceEquals(obj, null)) { return false; }
            if (ReferenceEquals(this, obj)) { return true; }
            // An exact type match is required, so an instance of a derived type never equals a
            // base-typed cell.
            return obj.GetType() == typeof(TailoredSummaryCell) && Equals((TailoredSummaryCell)obj);
        }

        public override int GetHashCode()
        {
            // Overflow wraps in the unchecked block. The fields hashed are the same set Equals
            // compares, which keeps equal cells hashing alike.
            unchecked
            {
                var hashCode = FullyQualifiedReference != null ? FullyQualifiedReference.GetHashCode() : 0;
                hashCode = (hashCode * 397) ^ (UserName != null ? UserName.GetHashCode() : 0);
                hashCode = (hashCode * 397) ^ NodeType.GetHashCode();
                hashCode = (hashCode * 397) ^ AttributeId.GetHashCode();
                hashCode = (hashCode * 397) ^ BACnetClassId.GetHashCode();
                hashCode = (hashCode * 397) ^ ClassId.GetHashCode();
                hashCode = (hashCode * 397) ^ (Error != null ? Error.GetHashCode() : 0);
                return hashCode;
            }
        }

        public static bool operator ==(TailoredSummaryCell left, TailoredSummaryCell right)
        {
            return Equals(left, right);
        }

        public static bool operator !=(TailoredSummaryCell left, TailoredSummaryCell right)
        {
            return !Equals(left, right);
        }
        #endregion IEquatable

        /// <summary>
        /// Gets the count of the cells of this instance; always returns 1.
        /// </summary>
        /// <returns>The count of the cells of this instance; always returns 1.</returns>
        public int Count()
        {
            return 1;
        }

        /// <summary>
        /// Gets the count of the children items of this instance; always returns 0.
        /// </summary>
        /// <returns>The count of the children items of this instance; always returns 0.</returns>
        public int ChildCount()
        {
            return 0;
        }

        /// <summary>
        /// Gets a value indicating whether this instance has an error.
        /// </summary>
        /// <returns>A value indicating whether this instance has an error.</returns>
        public bool HasError { get { return Error != null; } }

        /// <summary>
        /// Gets the error for this instance, or null if there is none.
        /// </summary>
        /// <returns>The error for this instance, or null if there is none.</returns>
        public error Error { get; private set; }
    }
}
