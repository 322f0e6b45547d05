/*
 * Maps the "BACoid" element, whose Id and Name live as XML attributes rather than fields. The
 * primary constructor sets them through the properties. ToNode passes only the "id" and nil
 * attribute names to Attributes.Subset, along with the element's content.
 */
using System.Xml;
using SolreTra.Tools.Useful.Collections;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.Classes.Helpers;

namespace SolreTra.Tools.Garvevex.Classes.Elements
 {
    [ElementName("BACoid", false)]       // must be an exact match
    public class BacOId : ClassDataElementWithContent, IValue // pointer structure
     {
        // CUSTOM PROPERTIES

        public ClassSet? Id { get => (ClassSet?)AttributePropertyHandler<int>.Get("id", this); set => AttributePropertyHandler<int>.Set("id", this, (int?)value); }
        /// <summary>
        /// Reads and writes the "name" attribute through StringAttributeHandler.
        /// </summary>
        public string Name { get => StringAttributeHandler.Get("name", this); set => StringAttributeHandler.Set("name", this, value); }

        // PRIMARY CONSTRUCTORS

        public BacOId(out Future<ClassDataElement> parentFuture, ClassSet? id, string name, string content) : base(out parentFuture, content)
         {
            // Goes through the property, so the ClassSet is stored as the int "id" attribute; a
            // null id becomes a null int.
            Id = id;
            // The content was already handed to the base constructor, so only the attributes
            // remain to set here.
            Name = name;
        }

        // XML CONSTRUCTORS

        public BacOId(ClassDataElement parent, Tools.Useful.DataStructures.DomNode node) : base(parent, node) { } // This method is the same for all subclasses

        // OVERRIDES

        public override Tools.Useful.DataStructures.DomNode ToNode() => new Tools.Useful.DataStructures.DomNode(Useful.Xml.DomConstants.JalberioNamespace + ElementName, Attributes.Subset(default(SubsetKeyOrder),
                Tools.Useful.DataStructures.DomNamespace.None.GetName("id"), Useful.Xml.DomConstants.Nil), Content);
    }
}
