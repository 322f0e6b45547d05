using System.Xml;
using SolreTra.Tools.Useful.DataStructures;
using SolreTra.Tools.Useful.Collections;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.Classes.Helpers;

namespace SolreTra.Tools.Garvevex.Classes.Elements
 {
    // This class contains properties that elements only need once (Class is always at the top)
    [ElementName("class", false)]       // must be an exact match
    public class Class : ClassDataElement
     {
        /// <summary>
        /// Same int-backed ClassSet cast as BacOId.Id, so the number survives the cast both ways.
        /// This element holds no content, and ToNode writes only its attributes.
        /// </summary>
        public ClassSet? Id { get => (ClassSet?)AttributePropertyHandler<int>.Get("id", this); set => AttributePropertyHandler<int>.Set("id", this, (int?)value); }

        // XML CONSTRUCTORS

        public Class(ClassDataElement parent, Tools.Useful.DataStructures.DomNode node) : base(parent, node) { } // This method is the same for all subclasses

        // PRIMARY CONSTRUCTORS

        public Class(out Future<ClassDataElement> parentFuture, ClassSet? id) : base(out parentFuture) => Id = id;

        // OVERRIDES

        public override Tools.Useful.DataStructures.DomNode ToNode() => new Tools.Useful.DataStructures.DomNode(Useful.Xml.DomConstants.JalberioNamespace + ElementName, Attributes);
    }
}
