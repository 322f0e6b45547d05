using SolreTra.Tools.Useful.DataStructures;
using System.Collections.Generic;
using System.Linq;

namespace SolreTra.Tools.Garvevex.Objects.Elements
{
    /// <summary>
    /// Represents an object in the XML of type T.
    /// </summary>
    /// <typeparam name="T">The type of value being stored in Items.</typeparam>
    public abstract class ObjectElementWithMultipleChildren<T> : ObjectElement where T: ObjectElement
    {
        /// <summary>
        /// These are the items in the list/struct.
        /// </summary>
        public virtual List<T> Items { get; private set; }

        /// <summary>
        /// Children that are not of type T or whose tag is unknown are dropped here, so they are
        /// lost when the element is written back out.
        /// </summary>
        public ObjectElementWithMultipleChildren(ObjectElement parent, DomNode node, Global.State state)
            : base(parent, node, state)
            => Items = new List<T>(State.ObjectFactory
                .Create<T>(this, node.Content, state));

        /// <summary>
        /// Starts with an empty list so Items is never null for elements built in code.
        /// </summary>
        public ObjectElementWithMultipleChildren(ObjectElement parent, Global.State state) : base(parent, state)
            => Items = new List<T>();

        /// <summary>
        /// This returns a node that represents this element.
        /// </summary>
        /// <returns>The node that represents this element.</returns>
        public override DomNode ToNode() => new DomNode(
            Garvevex.Useful.Xml.DomConstants.JalberioNamespace + ElementName, Attributes,
            Items.Select(i => i.ToNode()).ToList()
        );
    }
}
