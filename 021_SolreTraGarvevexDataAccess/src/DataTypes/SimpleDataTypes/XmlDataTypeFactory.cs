/*
 * Builds the XML-backed data types from their nodes by reading attributes and child text, parsing
 * the numbers and handing the node to each constructor so the object can later write back to it.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using SolreTra.Garvevex.DataAccess.CCTClassExtensions;

namespace SolreTra.Garvevex.DataAccess.DataTypes.SimpleDataTypes
{
    public static class XmlDataTypeFactory
    {
        public static BacOId CreateBacOId(XmlNode node)
        {
            // The id attribute holds the class id and the node's text holds the instance id; text
            // that does not parse throws.
            var id = node.GetAttributeValue("id");
            var instanceId = node.InnerText;

            // Create a block identifier to the class.
            return new BacOId(node, ushort.Parse(id), uint.Parse(instanceId));
        }

        public static Block CreateBlock(XmlNode node, BacOId bacOId, JalberioEnum attributeId)
        {
            var reference = node.GetAttributeValue("ref");

            // Create a block object instance to the class.
            return new Block(node, reference, bacOId, attributeId);
        }

        public static Connection CreateConnection(XmlNode node, int index, int state)
        {
            // Children are read by position as source block, source attribute, destination block
            // and destination attribute, so the node needs at least four children.
            var sourceBlock = node.ChildNodes[0].InnerText;
            var sourceAttribute = node.ChildNodes[1].InnerText;
            var destinationBlock = node.ChildNodes[2].InnerText;
            var destinationAttribute = node.ChildNodes[3].InnerText;

            // Create a connection object instance to the class.
            return new Connection(node, ushort.Parse(sourceBlock), ushort.Parse(sourceAttribute),
                ushort.Parse(destinationBlock), ushort.Parse(destinationAttribute), index, state);
        }

        public static T CreateSwimlane<T, TItem>(XmlNode node, IEnumerable<TItem> items) where T : Swimlane<TItem>
        {
            var state = node.ChildNodes[0].InnerText;

            // Reflection calls a constructor taking (XmlNode, int), so each swimlane type must
            // declare one; the first child's text supplies the state.
            var swimlane = (T)Activator.CreateInstance(typeof(T), node, int.Parse(state));

            foreach (var item in items)
            {
                swimlane.AddItem(item);
            }

            return swimlane;
        }
    }
}
