using System;
using System.Xml;
using SolreTra.Tools.Useful;
using SolreTra.Tools.Useful.Collections;
using SolreTra.Tools.Garvevex.Classes.Helpers;

namespace SolreTra.Tools.Garvevex.Classes.Elements
 {
    /// <summary>
    /// Tag "boolean". ToNode keeps only the subset selected by Nil from the attributes.
    /// </summary>
    [ElementName("boolean", false)]
    public class Boolean : ClassDataElementWithContent, IValue // boolean structure referred to as just a data type
     {
        // Constructors
        public Boolean(ClassDataElement parent, Tools.Useful.DataStructures.DomNode node) : base(parent, node) { } // This method is the same for all classes and subclasses

        /// <summary>
        /// The bool is stored as text content: true becomes "1" and false "0". This constructor
        /// produces no other value.
        /// </summary>
        public Boolean(out Future<ClassDataElement> parentFuture, bool content) : base(out parentFuture, content ? "1" : "0") {  }

        // Overrides
        public override Tools.Useful.DataStructures.DomNode ToNode() => new Tools.Useful.DataStructures.DomNode(Useful.Xml.DomConstants.JalberioNamespace + ElementName, Attributes.Subset(default(SubsetKeyOrder), Useful.Xml.DomConstants.Nil), Content);
    }
}
