/*
 * Pairs a class id and an instance id with the XML node they were read from, and keeps the node
 * and the fields in step when UpdateValues changes them. Equality and hashing use the two ids
 * alone, never the node.
 */
using System.Xml;

namespace SolreTra.Garvevex.DataAccess.DataTypes.SimpleDataTypes
{
    public class BacOId : XmlDataType<BacOId>
    {
        private ushort classId;
        private uint instanceId;

        public BacOId(XmlNode node, ushort classId, uint instanceId) : base(node)
        {
            this.classId = classId;
            this.instanceId = instanceId;
        }

        public ushort ClassId
        {
            get { return this.classId; }
        }

        public uint InstanceId
        {
            get { return this.instanceId; }
        }

        public bool IsActivitySequencer
        {
            get { return (this.ClassId == 536) || (this.ClassId == 575); }
        }

        public override bool Equals(BacOId other)
        {
            return other.classId == this.classId && other.instanceId == this.instanceId;
        }

        public override int GetHashCode()
        {
            return (this.classId.GetHashCode()*397) ^ this.instanceId.GetHashCode();
        }

        public override string ToString()
        {
            // Doubled braces produce literal braces, so class 5 with instance 12 gives "{5,12}".
            return string.Format("{{{0},{1}}}", this.classId, this.instanceId);
        }

        /// <summary>
        /// Writes the class id to the node's id attribute and the instance id to its first child's
        /// value before updating the fields, so the XML and the in-memory ids agree.
        /// </summary>
        public void UpdateValues(ushort newClassId, uint newInstanceId)
        {
            this.Node.Attributes["id"].Value = newClassId.ToString();
            this.Node.FirstChild.Value = newInstanceId.ToString();
            this.classId = newClassId;
            this.instanceId = newInstanceId;
        }
    }
}
