using System;
using SolreTra.Garvevex.BACnet;
using SolreTra.GarvevexIII.CoreXmlDatatypes;

namespace SolreTra.Garvevex.TailoredSummary
{
    /// <summary>
    /// Describes a column of a <see cref="TailoredSummaryTable"/>.
    /// </summary>
    public class TailoredSummaryColumn : ITailoredSummaryItem, IEquatable<TailoredSummaryColumn>
    {
        /// <summary>
        /// The string and attribute compare encode field size.  Expected to improve performance for parser.
        /// </summary>
        const int FixedSizeString = 5;   //  0x5XX   length over 255  +  0x4 Character set
        // so a 256 - 65535 character string is encoded 0xD501FFxx

        /// <summary>
        /// The boolean encode field size.  Expected to improve performance for parser.
        /// </summary>
        const int FixedSizeBoolean = 2;

        #region properties

        public string Name { get; private set; }

        /// <summary>
        /// Gets a value indicating whether this instance item query is defined.
        /// </summary>
        /// <returns>
        /// The item query is null
        /// </returns>
        public bool HasItemQuery { get; private set; }
        #endregion properties

        #region constructors
        /// <summary>
        /// Constructs a summary column that as defined by the defaults
        /// </summary>
        public TailoredSummaryColumn()
        {
            // The default column has an empty name and no item query.
            Name = string.Empty;
            HasItemQuery = false;
        }

        /// <summary>
        /// Creates a Tailored Summary Column with the specified name and an indication of whether the item query is defined
        /// </summary>
        /// <param name="name">The name to be displayed for the summary column in the site directory.</param>
        /// <param name="hasItemQuery">if set to <c>true</c> a hierarchical query can be performed.</param>
        public TailoredSummaryColumn(string name, bool hasItemQuery)
        {
            Name = name;
            HasItemQuery = hasItemQuery;
        }
        #endregion constructors

        #region encode decode methods
        /// <summary>
        /// Maximum number bytes needed for encoded
        /// </summary>
        /// <returns>Maximum number bytes needed to encode this that this type </returns>
        public int MaxEncodeSize()
        {
            // The fixed part is 5 bytes for the string header plus 2 for the boolean, 7 bytes in
            // all, added to the tagged size of Name.
            return FixedSizeString +
                TaggedValue.CalculateSize(Name) +
                FixedSizeBoolean;
        }

        /// <summary>
        /// Encode this type to a BACnet stream
        /// </summary>
        /// <param name="writer">stream owning object</param>
        public void Encode(BACnetWriter writer)
        {
            // The name and the flag are application-tagged and must stay in this order to match
            // Decode.
            writer.WriteStringAP(Name);
            writer.WriteBooleanAP(HasItemQuery);
        }

        /// <summary>
        /// Get a new instance of this type from a BACnetReader
        /// </summary>
        /// <param name="reader">stream being read</param>
        /// <returns>New instance of this type with data from the reader</returns>
        public static TailoredSummaryColumn Decode(BACnetReader reader)
        {
            var n = reader.ReadStringAP();
            var h = reader.ReadBooleanAP();
            return new TailoredSummaryColumn(n, h);
        }
        #endregion encode decode methods

        #region IEquatable
        public bool Equals(TailoredSummaryColumn other)
        {
            if (ReferenceEquals(other, null)) { return false; }
            if (ReferenceEquals(this, other)) { return true; }
            // Equality uses only Name and HasItemQuery, and GetHashCode mixes the same two fields.
            return Equals(other.Name, Name) && other.HasItemQuery.Equals(HasItemQuery);
        }

        public override bool Equals(object obj)
        {
            if (ReferenceEquals(obj, null)) { return false; }
            if (ReferenceEquals(this, obj)) { return true; }
            // An exact type match is required, so derived instances never compare equal to a
            // column.
            return obj.GetType() == typeof(TailoredSummaryColumn) && Equals((TailoredSummaryColumn)obj);
        }

        public override int GetHashCode()
        {
            // Multiplying by 397 mixes the name hash before the flag is XORed in, and overflow
            // wraps.
            unchecked
            {
                return ((Name != null ? Name.GetHashCode() : 0) * 397) ^ HasItemQuery.GetHashCode();
            }
        }

        public static bool operator ==(TailoredSummaryColumn left, TailoredSummaryColumn right)
        {
            return Equals(left, right);
        }

        public static bool operator !=(TailoredSummaryColumn left, TailoredSummaryColumn right)
        {
            return !Equals(left, right);
        }
        #endregion IEquatable

        /// <summary>
        /// Gets the count of the columns of this instance; always returns 1.
        /// </summary>
        /// <returns>The count of the columns of this instance; always returns 1.</returns>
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
        /// Gets a value indicating whether this instance has an error; always returns false.
        /// </summary>
        /// <returns>A value indicating whether this instance has an error; always returns false.</returns>
        public bool HasError { get { return Error != null; } }

        /// <summary>
        /// Gets the error for this instance; always returns null.
        /// </summary>
        /// <returns>The error for this instance; always returns null.</returns>
        public error Error { get { return null; } }
    }
}
