namespace SolreTra.Tools.Garvevex.Classes.Elements
{
    using SolreTra.Tools.Garvevex.Useful.Xml;
    using SolreTra.Tools.Useful.DataStructures;
    using System.Collections.Generic;
    using System.Linq;

    /// <seealso cref="ClassDataElement" />
    /// <seealso cref="IListValue" />
    /// <seealso cref="IValue" />
    [ElementName("array", false)]

    public class Array : ClassDataElement, IListValue, IValue
    {
        /// <summary>
        /// Gets the values.
        /// </summary>
        /// <value>
        /// The values.
        /// </value>
        public List<IValue> Values { get; private set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="Array" /> class.
        /// </summary>
        public Array(out Helpers.Future<ClassDataElement> parentFuture, IEnumerable<IValue> values) : base(out parentFuture)
        {
            // Copies the input into a new list, so later changes to the source sequence do not
            // affect the array.
            this.Values = new List<IValue>(values);
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="Array"/> class.
        /// </summary>
        /// <param name="parent">The parent.</param>
        /// <param name="node">The node.</param>
        public Array(ClassDataElement parent, DomNode node) : base(parent, node)
        {
            var values = new List<IValue>();

            foreach (var child in node.Content)
            {
                var e = ClassDataElementFactory.Create(this, child);

                if (e is IValue)
                {
                    values.Add(e as IValue);
                }
                else
                {
                    // Any child element that is not a value type rejects the whole array.
                    throw new System.Exception("Array tags can only contain child tags that implement IValue.");
                }
            }

            this.Values = values;
        }

        public override DomNode ToNode()
        {
            // Each value is cast to ClassDataElement to serialize it; a value that is not one
            // would cause a null reference here.
            return new DomNode(DomConstants.JalberioNamespace + this.ElementName,
                this.Attributes,
                this.Values.Select(v => (v as ClassDataElement).ToNode()));
        }
    }
}
