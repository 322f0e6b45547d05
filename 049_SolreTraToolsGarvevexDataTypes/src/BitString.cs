using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.Linq;
using System.Text;
using SolreTra.Tools.Useful.Extensions;

namespace SolreTra.Tools.Garvevex.DataTypes
{
    /// <summary>
    /// An immutable string of bits, optionally tied to the enumeration set that names them.
    /// </summary>
    public class BitString : IEquatableDataTypeValue<BitString>, IEnumerable<bool>
    {
        private readonly ImmutableArray<bool> bits;

        /// <summary>
        /// Initializes a new instance of the <see cref="BitString"/> class without a set.
        /// </summary>
        public BitString(IEnumerable<bool> bits) : this(null, bits) { }

        /// <summary>
        /// Initializes a new instance of the <see cref="BitString"/> class.
        /// </summary>
        public BitString(EnumSetId? set, IEnumerable<bool> bits)
        {
            Set = set;
            this.bits = bits.ToImmutableArray();
        }

        /// <summary>
        /// Gets the enumeration set that names the bits, if known.
        /// </summary>
        public EnumSetId? Set { get; }

        /// <summary>
        /// Gets the number of bits.
        /// </summary>
        public int Count => bits.Length;

        /// <summary>
        /// Gets the bit at the specified index.
        /// </summary>
        public bool this[int index] => bits[index];

        /// <inheritdoc />
        public DataType Type => DataType.BitString;

        /// <inheritdoc />
        public override string ToString()
        {
            var builder = new StringBuilder();
            if (Set.HasValue)
            {
                builder.Append(Set.Value.AsString()).Append(':');
            }
            foreach (var bit in bits)
            {
                builder.Append(bit ? '1' : '0');
            }
            return builder.ToString();
        }

        /// <inheritdoc />
        public override int GetHashCode() => bits.Aggregate(Set.GetHashCode(), (hash, bit) => (hash * -1521134295) + (bit ? 1 : 0));

        /// <inheritdoc />
        public override bool Equals(object obj) => obj is BitString other && Equals(other);

        /// <inheritdoc />
        public bool Equals(BitString other) => !(other is null) && Set == other.Set && bits.SequenceEqual(other.bits);

        /// <inheritdoc />
        public IEnumerator<bool> GetEnumerator() => ((IEnumerable<bool>)bits).GetEnumerator();

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() => GetEnumerator();

        /// <inheritdoc />
        public void Accept(IDataTypeVisitor visitor) => visitor.Visit(this);
    }
}
