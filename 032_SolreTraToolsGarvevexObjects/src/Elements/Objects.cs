using System;
using SolreTra.Tools.Useful.DataStructures;

namespace SolreTra.Tools.Garvevex.Objects.Elements
{
    /// <summary>
    /// Represents the objects tag in a garvevex XML. This is the root element of the garvevex object XML.
    /// </summary>
    [ElementName("objects")]
    public class Objects : ObjectElementWithMultipleChildren<Object>
    {
        /// <summary>
        /// Root element, so it always has a null parent.
        /// </summary>
        public Objects(Global.State state) : base(null, state) { }
        public Objects(DomNode node, Global.State state) : base(null, node, state) { }
    }
}
