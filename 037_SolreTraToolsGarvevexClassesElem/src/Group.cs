/*
 * Models a group element with name, id and low/high bounds held as attributes, and a list of
 * SubGroup children. Parsing keeps only children registered exactly as SubGroup. The future-based
 * constructor starts with an empty subgroup list.
 */
using System.Collections.Generic;
using SolreTra.Tools.Garvevex.Classes.Elements;
using SolreTra.Tools.Garvevex.Classes.Helpers;
using SolreTra.Tools.Garvevex.Useful.Xml;
using SolreTra.Tools.Useful.DataStructures;
using System.Linq;

namespace SolreTra.Tools.Garvevex.Classes.Elements
{
    [ElementName("group", false)]
    public class Group : ClassDataElement
    {
        public List<SubGroup> SubGroups { get; private set; }

        public string Name
        {
            get { return StringAttributeHandler.Get("name", this); }
            set { StringAttributeHandler.Set("name", this, value); }
        }

        public int? Id
        {
            get { return AttributePropertyHandler<int>.Get("id", this); }
            set { AttributePropertyHandler<int>.Set("id", this, value); }
        }

        /// <summary>
        /// Low and High go through the ushort handler, limiting them to 0 through 65535, unlike Id,
        /// which uses int.
        /// </summary>
        public ushort? Low
        {
            get { return AttributePropertyHandler<ushort>.Get("low", this); }
            set { AttributePropertyHandler<ushort>.Set("low", this, value); }
        }

        public ushort? High
        {
            get { return AttributePropertyHandler<ushort>.Get("high", this); }
            set { AttributePropertyHandler<ushort>.Set("high", this, value); }
        }

        public Group(ClassDataElement parent, DomNode node) : base(parent, node)
        {
            this.SubGroups = new List<SubGroup>(ClassDataElementFactory.Create<SubGroup>(this, node.Content));
        }

        public Group(out Future<ClassDataElement> parentFuture) : base(out parentFuture)
        {
            // Subgroups can be added to this list later, since ToNode reads it at call time.
            this.SubGroups = new List<SubGroup>();
        }

        public override DomNode ToNode()
        {
            // Subgroups are written back in list order, each through its own ToNode.
            return new DomNode(DomConstants.JalberioNamespace + this.ElementName, this.Attributes, this.SubGroups.Select(s => s.ToNode()));
        }
    }
}
