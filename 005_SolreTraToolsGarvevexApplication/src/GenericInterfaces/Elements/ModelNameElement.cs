using SolreTra.Tools.Useful.DataStructures;

namespace SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces.Elements
{
    /// <summary>
    /// Element that is used to match a model name.
    /// </summary>
    [ElementName("ModelName")]
    [ElementParent(typeof(DeviceElement))]
    internal class ModelNameElement : GenericInterfaceElement
    {
        /// <summary>
        /// Prefix and ExactMatch are loaded independently; either or both may be null when absent.
        /// </summary>
        [ChildElement]
        public PrefixElement Prefix { get; private set; }

        [ChildElement]
        public ModelNameExactMatchElement ExactMatch { get; private set; }

        public ModelNameElement(GenericInterfaceElement parent, DomNode node) : base(parent, node) { }
    }
    /// <summary>
    /// The exact match element for the model name match element.
    /// </summary>
    [ElementName("ExactMatch")]
    [ElementParent(typeof(ModelNameElement))]
    internal class ModelNameExactMatchElement : GenericInterfaceElement
    {
        [Content]
        public string Value { get; private set; }

        public ModelNameExactMatchElement(GenericInterfaceElement parent, DomNode node) : base(parent, node) { }
    }
}
