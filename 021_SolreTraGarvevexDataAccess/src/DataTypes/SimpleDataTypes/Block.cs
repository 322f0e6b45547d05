using System;
using System.Xml;

namespace SolreTra.Garvevex.DataAccess.DataTypes.SimpleDataTypes
{
    /// <summary>
    /// Block represents a CCT Block object instance.
    /// </summary>
    public class Block : XmlDataType<Block>
    {
        private readonly string reference;
        private readonly BacOId objectIdentifier;
        private readonly JalberioEnum attributeId;
        /// <summary>
        /// Swimlane and Index stay at -1 until they are assigned.
        /// </summary>
        private int swimlane = -1;
        private int index = -1;

        /// <summary>
        /// Initializes a new instance of the <see cref="Block"/> class.
        /// </summary>
        /// <param name="node">The XML node.</param>
        /// <param name="reference">The reference to the block object.</param>
        /// <param name="objectIdentifier">The BACoid of the block object.</param>
        /// <param name="attributeId">The name content attribute.</param>
        public Block(XmlNode node, string reference, BacOId objectIdentifier, JalberioEnum attributeId) : base(node)
        {
            this.reference = reference;
            this.objectIdentifier = objectIdentifier;
            this.attributeId = attributeId;
        }

        public JalberioEnum AttributeId
        {
            get { return this.attributeId; }
        }

        public string Reference
        {
            get { return this.reference; }
        }

        public BacOId ObjectIdentifier
        {
            get { return this.objectIdentifier; }
        }

        public int Swimlane
        {
            get { return this.swimlane; }
            set { this.swimlane = value; }
        }

        public int Index
        {
            get { return this.index; }
            set { this.index = value; }
        }

        /// <summary>
        /// Gets a value indicating whether this instance is input type.
        /// </summary>
        /// <value>
        /// <c>true</c> if this instance is input type; otherwise, <c>false</c>.
        /// </value>
        public bool IsInputType
        {
            get 
            {
                // Class ID's 526, 528 and 530 are inputs to an FP.
                return this.objectIdentifier.ClassId == 530 ||
                       this.objectIdentifier.ClassId == 528 ||
                       this.objectIdentifier.ClassId == 526;
            }
        }

        /// <summary>
        /// Gets a value indicating whether this instance is output type.
        /// </summary>
        /// <value>
        /// <c>true</c> if this instance is output type; otherwise, <c>false</c>.
        /// </value>
        public bool IsOutputType
        {
            get
            {
                // Class ID's 527, 529 and 531 are outputs of an FP.
                // If the ID matches, check to see if it is the
                // "This is Partitioning Block" Attribute's value.
                // If so, it is not treated as an output.
                if(this.objectIdentifier.ClassId == 531 ||
                   this.objectIdentifier.ClassId == 529 ||
                   this.objectIdentifier.ClassId == 527  )                                          
                {
                    // A value of 32520 in the attribute marks a partitioning block. Such a block
                    // is not treated as an output even when its class id is an output one.
                    return this.attributeId.Content != 32520;                   
                }

                return false;
            }
        }

        public override bool Equals(Block other)
        {
            // Uses the static object.Equals, so two null references count as equal. GetHashCode,
            // however, throws when the reference is null.
            return Equals(other.reference, this.reference);
        }

        public override int GetHashCode()
        {
            return (this.reference.GetHashCode()*397);
        }

        public override string ToString()
        {
            return this.reference;
        }
    }
}
