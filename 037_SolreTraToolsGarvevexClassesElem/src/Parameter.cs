using System.Linq;
using SolreTra.Tools.Garvevex.Useful.Xml;
using SolreTra.Tools.Useful.DataStructures;

namespace SolreTra.Tools.Garvevex.Classes.Elements
{
    /// <summary>
    ///     Defines a parameter.
    /// </summary>
    [ElementName("parameter", false)]
    public class Parameter : ClassDataElement
    {
        /// <summary>
        ///     The data of this parameter.
        /// </summary>
        public Data Data { get; set; }

        /// <summary>
        ///     Constructs a new Parameter for the sake of forward referencing a parent class.
        /// </summary>
        /// <param name="parentFuture">
        ///     Is an Future&lt;ClassDataElement> that will return this object when it is passed.
        /// </param>
        /// <param name="data">
        ///     Is the data of this parameter.
        /// </param>
        public Parameter(out Helpers.Future<ClassDataElement> parentFuture, Data data) : base(out parentFuture)
        {
            Data = data;
        }

        /// <summary>
        ///     Constructs a new Parameter from a DomNode.
        /// </summary>
        /// <param name="parent">
        ///     Is the ClassDataElement that will be the parent of this Parameter.
        /// </param>
        /// <param name="node">
        ///     Is the DomNode that holds the information to construct a Parameter.
        /// </param>
        public Parameter(ClassDataElement parent, DomNode node) : base(parent, node)
        {
            // Only the first child node is used; any further children are ignored here and are
            // lost when ToNode rebuilds the node.
            Data = ClassDataElementFactory.Create<Data>(this, node.Content.FirstOrDefault());
        }

        /// <summary>
        ///     Converts this Parameter back into a DomNode.
        /// </summary>
        /// <returns>
        ///     Returns the DomNode of this Parameter.
        /// </returns>
        public override DomNode ToNode()
        {
            // Data must be set before this is called, because its node is always written as the
            // single child.
            return new DomNode(DomConstants.JalberioNamespace + ElementName, Attributes, new[] { Data.ToNode() });
        }
    }
}
