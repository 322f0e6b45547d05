using SolreTra.Tools.Garvevex.Classes.Helpers;

using SolreTra.Tools.Garvevex.Useful.Xml;

using SolreTra.Tools.Useful.Collections;
using SolreTra.Tools.Useful.DataStructures;



namespace SolreTra.Tools.Garvevex.Classes.Elements
{
    /// <summary>
    /// Declares the clas as a DOM element with the name 'numeric'.
    /// </summary>
    [ElementName("numeric", false)]
    public class Numeric : ClassDataElement, IValue
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="Numeric"/> class.
        /// </summary>
        /// <param name="parentFuture">The parent future.</param>
        public Numeric(out Future<ClassDataElement> parentFuture) : base(out parentFuture)
        { }

        /// <summary>
        /// Initializes a new instance of the <see cref="Numeric"/> class.
        /// </summary>
        /// <param name="parentElement">The parent.</param>
        /// <param name="domNode">The node.</param>
        /// <exception>ArgumentException - The Element passed does not have the name of matching the type being instantiated. Expected element name: </exception>
        public Numeric(ClassDataElement parentElement, DomNode domNode) : base(parentElement, domNode)
        { }

        /// <summary>
        /// Serializes the Class Object to a Dom Element.
        /// </summary>
        /// <returns>
        /// The serialized Dom Element
        /// </returns>
        public override DomNode ToNode() => new DomNode(DomConstants.JalberioNamespace + ElementName, Attributes.Subset(SubsetKeyOrder.SuperSet, DomConstants.Nil));
    }
}
