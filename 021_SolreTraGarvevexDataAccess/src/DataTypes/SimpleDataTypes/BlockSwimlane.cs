using System.Linq;
using System.Xml;
using SolreTra.Garvevex.DataAccess.CCTClassExtensions;

namespace SolreTra.Garvevex.DataAccess.DataTypes.SimpleDataTypes
{
    public class BlockSwimlane : Swimlane<int>
    {
        public BlockSwimlane(XmlNode node, int state) : base(node, state)
        {
        }

        public override bool ContainsItem(int index)
        {
            // Items holds model indexes directly, so containment is a value match.
            return this.Items.Any(x => x == index);
        }

        public override void CreateXmlItem(int item)
        {
            // Create connection element of model index.
            var element = this.Node.OwnerDocument.CreateXmlElementChain(
                item.ToString(),
                XmlDocumentHelper.DefaultNamespace,
                new[] { "unsignedShort" });

            // Add element to swimlane.
            this.Node.ChildNodes[1].AppendChild(element);

            // Add index to items list.
            this.AddItem(item);
        }

        public override void RemoveItem(int index)
        {
            // Removes every occurrence of the index from the in-memory list only. The XML element
            // is left in place.
            this.Items.RemoveAll(x => x == index);
        }

        public override void ChangeItem(int oldIndex, int newIndex)
        {
            // Only the list changes, and the new index takes the original position of the old one.
            var position = this.Items.IndexOf(oldIndex);
            this.RemoveItem(oldIndex);
            if (position >= 0)
            {
                this.Items.Insert(position, newIndex);
            }
            else
            {
                this.AddItem(newIndex);
            }
        }
    }
}
