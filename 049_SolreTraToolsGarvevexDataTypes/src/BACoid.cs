using System;
using SolreTra.Tools.Useful.Extensions;

namespace SolreTra.Tools.Garvevex.DataTypes
{
    /// <summary>
    /// Identifies an object by its class (0 to 1023) and instance (0 to 4194303).
    /// </summary>
    public class BACoid : IEquatableDataTypeValue<BACoid>
    {
        /// <summary>
        /// The largest class number.
        /// </summary>
        public const int MaxClass = 1023;

        /// <summary>
        /// The largest instance number; it also stands for "any instance".
        /// </summary>
        public const int MaxInstance = 4194303;

        /// <summary>
        /// Initializes a new instance of the <see cref="BACoid"/> class.
        /// </summary>
        public BACoid(ClassId @class, int instance)
        {
            if ((ushort)@class > MaxClass)
            {
                throw new ArgumentOutOfRangeException(nameof(@class), "Class must be in the range 0 to 1023. Found " + @class.AsString() + ".");
            }
            if (instance < 0 || instance > MaxInstance)
            {
                throw new ArgumentOutOfRangeException(nameof(instance), "Instance must be in the range 0 to 4194303. Found " + instance.AsString() + ".");
            }
            Class = @class;
            Instance = instance;
        }

        /// <summary>
        /// Gets the class.
        /// </summary>
        public ClassId Class { get; }

        /// <summary>
        /// Gets the instance.
        /// </summary>
        public int Instance { get; }

        /// <inheritdoc />
        public DataType Type => DataType.BACoid;

        /// <inheritdoc />
        public override string ToString() => Class.AsString() + ":" + Instance.AsString();

        /// <inheritdoc />
        public override int GetHashCode() => ((int)Class << 22) | Instance;

        /// <inheritdoc />
        public override bool Equals(object obj) => obj is BACoid other && Equals(other);

        /// <inheritdoc />
        public bool Equals(BACoid other) => !(other is null) && Class == other.Class && Instance == other.Instance;

        public static bool operator ==(BACoid a, BACoid b) => a is null ? b is null : a.Equals(b);

        public static bool operator !=(BACoid a, BACoid b) => !(a == b);

        /// <inheritdoc />
        public void Accept(IDataTypeVisitor visitor) => visitor.Visit(this);
    }
}
