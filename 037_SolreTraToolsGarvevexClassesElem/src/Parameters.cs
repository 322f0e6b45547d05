using System.Collections.Generic;
using System.Linq;
using SolreTra.Tools.Garvevex.Useful.Xml;
using SolreTra.Tools.Useful.DataStructures;

namespace SolreTra.Tools.Garvevex.Classes.Elements
{
    /// <summary>
    ///     Defines a collection of parameters.
    /// </summary>
    [ElementName("parameters", false)]
    public class Parameters : ClassDataElement
    {
        /// <summary>
        ///     The list of Parameters.
        /// </summary>
        public List<Parameter> Values { get; }

        /// <summary>
        ///     The name of the property these parameters are for.
        /// </summary>
        public string Name
        {
            // Reads the raw "name" attribute; null when the attribute is absent.
            get => StringAttributeHandler.Get("name", this);
            set => StringAttributeHandler.Set("name", this, value);
        }
        
        /// <summary>
        ///     The id of the property these parameters are for.
        /// </summary>
        public int? Id
        {
            // Id is null when the "id" attribute is absent, and setting null goes through the same
            // handler as any other value.
            get => AttributePropertyHandler<int>.Get("id", this);
            set => AttributePropertyHandler<int>.Set("id", this, value);
        }

        /// <summary>
        ///     Constructs a new Parameters from a DomNode.
        /// </summary>
        /// <param name="parent">
        ///     Is the ClassDataElement that will be the parent of this Parameters.
        /// </param>
        /// <param name="node">
        ///     Is the DomNode that holds the information to construct a Parameters.
        /// </param>
        public Parameters(ClassDataElement parent, DomNode node) : base(parent, node)
        {
            // Every child node is read as a Parameter with this collection as its parent, keeping
            // document order.
            Values = new List<Parameter>(ClassDataElementFactory.Create<Parameter>(this, node.Content));
        }

        /// <summary>
        ///     Constructs a new Parameters for the sake of forward referencing a parent class.
        /// </summary>
        /// <param name="parentFuture">
        ///     Is an Future&lt;ClassDataElement> that will return this object when it is passed.
        /// </param>
        public Parameters(out Helpers.Future<ClassDataElement> parentFuture) : base(out parentFuture)
        {
            // Starts empty so that callers can add parameters after the parent future is resolved.
            Values = new List<Parameter>();
        }
        
        /// <summary>
        ///     Converts this Parameters back into a DomNode.
        /// </summary>
        /// <returns>
        ///     Returns the DomNode of this Parameters.
        /// </returns>
        public override DomNode ToNode()
        {
            // The child nodes are rebuilt from Values, so parameters added or removed after
            // construction are reflected in the output.
            return new DomNode(DomConstants.JalberioNamespace + ElementName, Attributes, Values.Select(v => v.ToNode()));
        }
    }
}
