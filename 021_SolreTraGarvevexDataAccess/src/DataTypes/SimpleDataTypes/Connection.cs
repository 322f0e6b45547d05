/*
 * Represents one link from a source block attribute to a destination block attribute, kept with
 * its XML node, a position index and the swimlane state it belongs to. The block and attribute
 * numbers and the swimlane are fixed at construction; only the index can change later. Equality
 * and hashing use the four endpoint numbers and the swimlane but not the index, so a connection
 * keeps its identity when it is renumbered.
 */
using System;
using System.Xml;

namespace SolreTra.Garvevex.DataAccess.DataTypes.SimpleDataTypes
{
    /// <summary>
    /// Connection represents a CCT connection object instance.
    /// </summary>
    public class Connection : XmlDataType<Connection>
    {
        private readonly ushort sourceBlock;
        private readonly ushort sourceAttribute;
        private readonly ushort destinationBlock;
        private readonly ushort destinationAttribute;
        private int index;
        private readonly int swimlane;

        /// <summary>
        /// Initializes a new instance of the <see cref="Connection"/> class.
        /// </summary>
        /// <param name="node">The XML node.</param>
        /// <param name="sourceBlock">The source block.</param>
        /// <param name="sourceAttribute">The source attribute.</param>
        /// <param name="destinationBlock">The destination block.</param>
        /// <param name="destinationAttribute">The destination attribute.</param>
        public Connection(
            XmlNode node,
            ushort sourceBlock,
            ushort sourceAttribute,
            ushort destinationBlock,
            ushort destinationAttribute,
            int index,
            int swimlane) : base(node)
        {
            this.sourceBlock = sourceBlock;
            this.sourceAttribute = sourceAttribute;
            this.destinationBlock = destinationBlock;
            this.destinationAttribute = destinationAttribute;
            // The factory passes the caller's index and the state as these two values.
            this.index = index;
            this.swimlane = swimlane;
        }

        public int Index
        {
            get { return this.index; }
            set { this.index = value; }
        }

        public int Swimlane
        {
            get { return this.swimlane; }
        }

        public ushort SourceBlockIndex
        {
            get { return this.sourceBlock; }
        }

        public ushort DestinationBlockIndex
        {
            get { return this.destinationBlock; }
        }

        public override bool Equals(Connection other)
        {
            // Index is left out, so the same link found at two positions compares equal.
            return other.sourceBlock == this.sourceBlock
                && other.sourceAttribute == this.sourceAttribute
                && other.destinationBlock == this.destinationBlock
                && other.destinationAttribute == this.destinationAttribute
                && other.swimlane == this.swimlane;
        }

        public override int GetHashCode()
        {
            // unchecked lets the multiply-by-397 chain wrap around on overflow instead of throwing
            // in checked builds.
            unchecked
            {
                int result = this.sourceBlock.GetHashCode();
                result = (result * 397) ^ this.sourceAttribute.GetHashCode();
                result = (result * 397) ^ this.destinationBlock.GetHashCode();
                result = (result * 397) ^ this.destinationAttribute.GetHashCode();
                result = (result * 397) ^ this.swimlane.GetHashCode();
                return result;
            }
        }

        public override string ToString()
        {
            // For example index 3 linking block 2 attribute 5 to block 7 attribute 1 gives "[3]
            // 2.5 -> 7.1".
            return string.Concat("[", this.index, "] ", this.sourceBlock, ".", this.sourceAttribute, " -> ", this.destinationBlock, ".", this.destinationAttribute);
        }
    }
}
