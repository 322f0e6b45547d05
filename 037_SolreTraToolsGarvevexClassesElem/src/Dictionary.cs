/*
 * Represents a dictionary element: an optional EnumSet number kept as an integer attribute, and a
 * list of entries. The entries are parsed from the node's children or copied from a given
 * sequence. ToNode emits them as child nodes in list order.
 */
using System.Collections.Generic;
using System.Linq;
using SolreTra.Tools.Garvevex.Classes.Elements;
using SolreTra.Tools.Garvevex.Classes.Helpers;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.Useful.Xml;
using SolreTra.Tools.Useful.DataStructures;

namespace SolreTra.Tools.Garvevex.Classes.Elements
{
    [ElementName("dictionary", false)]
    public class Dictionary : ClassDataElement
    {
        public EnumSet? Set
        {
            get
            {
                var setNumber = AttributePropertyHandler<int>.Get("set", this);
                if (!setNumber.HasValue)
                {
                    return null;
                }
                else
                {
                    // The int attribute is cut to ushort before becoming an EnumSet, as in the
                    // property id of the data element.
                    return (EnumSet)(ushort)setNumber;
                }
            }

            set
            {
                AttributePropertyHandler<int>.Set("set", this, (int?)value);
            }
        }

        public List<T> Entries { get; private set; }

        public Dictionary(ClassDataElement parent, DomNode node) : base(parent, node)
        {
            // The factory's sequence overload drops children whose registered type isn't exactly
            // the entry type, so such children vanish on a round trip.
            this.Entries = new List<T>(ClassDataElementFactory.Create<T>(this, node.Content));
        }

        public Dictionary(out Future<ClassDataElement> parentFuture, EnumSet? set, IEnumerable<T> entries) : base(out parentFuture)
        {
            this.Set = set;
            this.Entries = new List<T>(entries);
        }

        public override DomNode ToNode()
        {
            return new DomNode(DomConstants.JalberioNamespace + this.ElementName, this.Attributes, this.Entries.Select(e => e.ToNode()));
        }
    }
}
