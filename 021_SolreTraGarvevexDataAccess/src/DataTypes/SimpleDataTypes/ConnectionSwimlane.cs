using System;
using System.Linq;
using System.Xml;
using SolreTra.Garvevex.DataAccess.CCTClassExtensions;

namespace SolreTra.Garvevex.DataAccess.DataTypes.SimpleDataTypes
{
    /// <summary>
    /// Connection swimlane type model a connection executive swimlane.
    /// </summary>
    public class ConnectionSwimlane : Swimlane<SwimlaneConnection>
    {
        public ConnectionSwimlane(XmlNode node, int state) : base(node, state)
        {
        }

        public override bool ContainsItem(int index)
        {
            return this.Items.Any(x => x.Index == index);
        }

        public override void CreateXmlItem(SwimlaneConnection item)
        {
            // Create a connection element containing the index of the connection.
            var connectionElement = this.Node.OwnerDocument.CreateXmlElementChain(
                item.Index.ToString(),
                XmlDocumentHelper.DefaultNamespace,
                new[] { "struct", "structElement", "unsignedShort" });

            // Create a connection type element containing the type of the connection.
            var typeElement = this.Node.OwnerDocument.CreateXmlElementChain(
                ((ushort)item.Type).ToString(),
                XmlDocumentHelper.DefaultNamespace,
                new[] { "structElement", "unsignedShort" });

            connectionElement.AppendChild(typeElement);

            // Add struct connection element to executive's swimlane at the selected state.
            this.Node.ChildNodes[1].FirstChild.AppendChild(connectionElement);

            // Add index to ConnectionSwimlane list.
            this.AddItem(item);
        }

        public override void RemoveItem(int index)
        {
            this.Items.RemoveAll(x => x.Index == index);
        }

        public override void ChangeItem(int oldIndex, int newIndex)
        {
            // Returns -1 when the old index is missing, and the indexer then throws
            // ArgumentOutOfRangeException. The connection type is kept in place.
            var connectionType = this.Items.FindIndex(x => x.Index == oldIndex);

            this.Items[connectionType] = new SwimlaneConnection((ushort) newIndex, this.Items[connectionType].Type);
        }
    }
}
