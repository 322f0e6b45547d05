/*
 * Models a command element whose integer and string settings live in the element's attribute
 * collection, read and written through handler helpers, with an optional Parameters child. Parsing
 * takes only the first child node as the parameters. Building in code always creates an empty
 * Parameters linked back to this command. ToNode writes the attributes and, when present, the
 * parameters child.
 */
using SolreTra.Tools.Garvevex.Classes.Elements;
using SolreTra.Tools.Garvevex.Classes.Helpers;
using SolreTra.Tools.Garvevex.Useful.Xml;
using SolreTra.Tools.Useful.DataStructures;
using System.Linq;

namespace SolreTra.Tools.Garvevex.Classes.Elements
{
    [ElementName("command", false)]
    public class Command : ClassDataElement
    {
        public Parameters Parameters { get; set; }

        public int? UserId
        {
            get { return AttributePropertyHandler<int>.Get("userId", this); }
            set { AttributePropertyHandler<int>.Set("userId", this, value); }
        }

        public string UserCommandName
        {
            get { return StringAttributeHandler.Get("userCmdName", this); }
            set { StringAttributeHandler.Set("userCmdName", this, value); }
        }

        public int? Access
        {
            get { return AttributePropertyHandler<int>.Get("access", this); }
            set { AttributePropertyHandler<int>.Set("access", this, value); }
        }

        public int? Default
        {
            get { return AttributePropertyHandler<int>.Get("default", this); }
            set { AttributePropertyHandler<int>.Set("default", this, value); }
        }

        public int? Prioritized
        {
            get { return AttributePropertyHandler<int>.Get("prioritized", this); }
            set { AttributePropertyHandler<int>.Set("prioritized", this, value); }
        }

        public Command(ClassDataElement parent, DomNode node) : base(parent, node)
        {
            // FirstOrDefault yields null for a childless node, and the factory then returns null,
            // so Parameters stays null; a first child registered as any other type also gives
            // null.
            this.Parameters = ClassDataElementFactory.Create<Parameters>(this, node.Content.FirstOrDefault());
        }

        public Command(out Future<ClassDataElement> parentFuture) : base(out parentFuture)
        {
            Future<ClassDataElement> parametersParentFuture;
            this.Parameters = new Parameters(out parametersParentFuture);
            // Satisfy hands this command to the new Parameters as the parent it was built to wait
            // for.
            parametersParentFuture.Satisfy(this);
        }

        public override DomNode ToNode()
        {
            // Without parameters the node is written with attributes only and no children.
            if (this.Parameters == null)
            {
                return new DomNode(DomConstants.JalberioNamespace + this.ElementName, this.Attributes);
            }
            else
            {
                return new DomNode(DomConstants.JalberioNamespace + this.ElementName, this.Attributes, new DomNode[] { this.Parameters.ToNode() });
            }
        }
    }
}
