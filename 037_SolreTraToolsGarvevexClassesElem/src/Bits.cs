using System.Numerics;
using System.Xml;
using SolreTra.Tools.Useful.DataStructures;
using SolreTra.Tools.Useful.Collections;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.Classes.Helpers;

namespace SolreTra.Tools.Garvevex.Classes.Elements
 {
    /// <summary>
    /// Tag "bits". Set is stored as the "set" attribute through the int handler, cast to and from
    /// EnumSet. ToNode writes back every attribute, not a chosen subset.
    /// </summary>
    [ElementName("bits", false)]        // must be an exact match
    public class Bits : ClassDataElementWithContent, IValue // mask structure
     {
        // CUSTOM PROPERTIES

        public EnumSet? Set { get => (EnumSet?)AttributePropertyHandler<int>.Get("set", this); set => AttributePropertyHandler<int>.Set("set", this, (int?)value); }

        // PRIMARY CONSTRUCTORS

        public Bits(out Future<ClassDataElement> parentFuture, EnumSet? set, string content) : base(out parentFuture, content) => Set = set;

        // XML CONSTRUCTORS

        public Bits(ClassDataElement parent, Tools.Useful.DataStructures.DomNode node) : base(parent, node) { } // This method is the same for all subclasses

        // OVERRIDES

        public override Tools.Useful.DataStructures.DomNode ToNode() => new Tools.Useful.DataStructures.DomNode(Useful.Xml.DomConstants.JalberioNamespace + ElementName, Attributes, Content);
    }
}
