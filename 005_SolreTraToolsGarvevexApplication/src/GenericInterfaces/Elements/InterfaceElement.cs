/*
 * Models the root Interface node, whose null parent marker matches its place at the top of the
 * tree. Each section child is the first matching node found, or null when that node is absent.
 */
using SolreTra.Tools.Useful.DataStructures;

namespace SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces.Elements
{
    [ElementName("Interface")]
    [ElementParent(null)]
    internal class InterfaceElement : GenericInterfaceElement
    {
        /// <summary>
        /// Stays "1.0" unless a schemaVersion attribute is present, because missing attributes are
        /// never assigned.
        /// </summary>
        [AttributeName("schemaVersion")]
        public string SchemaVersion { get; private set; } = "1.0";

        [AttributeName("name")]
        public string Name { get; private set; }

        [AttributeName("description")]
        public string Description { get; private set; }

        /// <summary>
        /// Stays 0 without a revision attribute.
        /// </summary>
        [AttributeName("revision")]
        public ushort Revision { get; private set; }

        [ChildElement]
        public DeviceElement Device { get; private set; }

        [ChildElement]
        public PointsElement Points { get; private set; }

        [ChildElement]
        public DefinitionsElement Definitions { get; private set; }

        [ChildElement]
        public ApplicationsElement Applications { get; private set; }

        public InterfaceElement(GenericInterfaceElement parent, DomNode node) : base(parent, node) { }
    }
}
