namespace SolreTra.Tools.Garvevex.Classes.Elements
{
    using SolreTra.Tools.Garvevex.Classes.Helpers;
    using SolreTra.Tools.Garvevex.Useful.Xml;
    using SolreTra.Tools.Useful.DataStructures;

    /// <summary>
    /// <see cref="ClassDataElement"/> representation of XSOD element named <c>time</c>.
    /// </summary>
    [ElementName("time", false)]
    public class Time : ClassDataElementWithContent, IValue
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="Time"/> class.
        /// </summary>
        /// <param name="parentFuture"><see cref="Future"/> object that reference new <see cref="Time"/> instance's parent.</param>
        /// <param name="content">Initializes an element content.</param>
        public Time(out Future<ClassDataElement> parentFuture, string content)
            : base(out parentFuture, content)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="Time"/> class that is wrapper for existing element.
        /// </summary>
        /// <param name="parent">The parent of new <see cref="Time"/> instance that must implement <see cref="ClassDataElement"/>.</param>
        /// <param name="node">Existing element's raw data of <see cref="DomNode"/> type.</param>
        public Time(ClassDataElement parent, DomNode node)
            : base(parent, node)
        {
        }

        /// <inheritdoc />
        public override DomNode ToNode()
        {
            // All attributes of a wrapped node are written back as read, with the content as
            // element text. No check of the time format is made here, so the content goes out
            // exactly as stored.
            return new DomNode(DomConstants.JalberioNamespace + ElementName, Attributes, Content);
        }
    }
}
