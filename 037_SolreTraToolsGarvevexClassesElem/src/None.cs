using SolreTra.Tools.Garvevex.Classes.Helpers;

using SolreTra.Tools.Garvevex.Useful.Xml;

using SolreTra.Tools.Useful.DataStructures;



namespace SolreTra.Tools.Garvevex.Classes.Elements
{
    /// <summary>
    /// Declares the clas as a DOM element with the name 'none'.
    /// </summary>
    [ElementName("none", false)]
    public class None : ClassDataElement, IValue
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="None"/> class.
        /// </summary>
        /// <param name="parent">The parent.</param>
        /// <param name="node">The node.</param>
        public None(ClassDataElement parent, DomNode node) : base(parent, node)
        { }

        /// <summary>
        /// Serializes the Class Object to a Dom Element.
        /// </summary>
        /// <returns>
        /// The serialized Dom Element
        /// </returns>
        public override DomNode ToNode() => new DomNode(DomConstants.JalberioNamespace + ElementName, Attributes);
    }
}
