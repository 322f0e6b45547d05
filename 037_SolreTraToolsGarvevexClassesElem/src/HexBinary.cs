using SolreTra.Tools.Garvevex.Classes.Helpers;

using SolreTra.Tools.Garvevex.Useful.Xml;

using SolreTra.Tools.Useful.Collections;
using SolreTra.Tools.Useful.DataStructures;



namespace SolreTra.Tools.Garvevex.Classes.Elements
{
    /// <summary>
    /// Declares the clas as a DOM element with the name 'hexBinary'.
    /// </summary>
    [ElementName("hexBinary", false)]
    public class HexBinary : ClassDataElementWithContent, IValue
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="HexBinary"/> class.
        /// </summary>
        /// <param name="parentFuture">The parent future.</param>
        /// <param name="content">The content.</param>
        public HexBinary(out Future<ClassDataElement> parentFuture, string content) : base(out parentFuture, content)
        { }

        /// <summary>
        /// Initializes a new instance of the <see cref="HexBinary"/> class.
        /// </summary>
        /// <param name="parent">The parent.</param>
        /// <param name="node">The node.</param>
        /// <exception>ArgumentException - The Element passed does not have the name of matching the type being instantiated. Expected element name: </exception>
        public HexBinary(ClassDataElement parent, DomNode node) : base(parent, node)
        { }

        /// <summary>
        /// Serializes the Class Object to a Dom Element.
        /// </summary>
        /// <returns>
        /// The serialized Dom Element
        /// </returns>
        public override DomNode ToNode() => new DomNode(DomConstants.JalberioNamespace + ElementName, Attributes.Subset(SubsetKeyOrder.SuperSet, DomConstants.Nil), Content);
    }
}
