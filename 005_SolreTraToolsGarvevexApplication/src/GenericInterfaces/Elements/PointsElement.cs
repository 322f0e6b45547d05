using SolreTra.Tools.Useful.DataStructures;
using System.Collections.Generic;
using System.Linq;

namespace SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces.Elements
{
    /// <summary>
    /// Represents a points element from our schema.
    /// </summary>
    [ElementName("Points")]
    [ElementParent(typeof(InterfaceElement))]
    internal class PointsElement : GenericInterfaceElement
    {
        [AttributeName("updateRate")]
        public ushort UpdateRate { get; private set; }

        [AttributeName("defaultPrefix")]
        public string DefaultPrefix { get; private set; }

        /// <summary>
        /// Gets all points and still keeps the mapping grouped by parent -- used for configuration
        /// modification purposes.
        /// </summary>
        public IEnumerable<PointsPrototypeElement> Points
        {
            get
            {
                // Yields items lazily, so callers cannot change the list that was loaded.
                foreach (PointsPrototypeElement item in points)
                {
                    yield return item;
                }
            }
        }

        /// <summary>
        /// Holds Input and Output children together, ordered by the placeholder's element names
        /// rather than by document order.
        /// </summary>
        [ChildElement]
        private List<PointsPrototypeElement> points = new List<PointsPrototypeElement>();

        public PointsElement(GenericInterfaceElement parent, DomNode node) : base(parent, node) { }
    }
}
