/*
 * Parses a collection of object classes in two passes. The first pass builds every ObjectClass and
 * indexes both the classes and their superclass futures by Id. The second pass links each class to
 * its superclass when that superclass is in the same collection. Classes whose superclass is not
 * in this collection keep a null SuperClass.
 */
using System.Collections.Generic;
using System.Linq;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.Classes.Helpers;
using SolreTra.Tools.Garvevex.Useful.Xml;
using SolreTra.Tools.Useful.DataStructures;

namespace SolreTra.Tools.Garvevex.Classes.Elements
{
    [ElementName(name: "objectClasses")]
    public class ObjectClasses: ClassDataElement
    {
        public List<ObjectClass> Classes { get; private set; }

        public ObjectClasses(out Future<ClassDataElement> parentFuture, IEnumerable<ObjectClass> classes): base(out parentFuture)
        {
            Classes = new List<ObjectClass>(classes);
        }

        public ObjectClasses(ClassDataElement parent, DomNode node): base(parent, node)
        {
            // The element name is read from ObjectClass's ElementName attribute so that child
            // nodes can be checked against it.
            var elementNames = typeof(ObjectClass).GetCustomAttributes(typeof(ElementNameAttribute), false);
            if (elementNames.Length < 1) throw new System.Exception("Unable to find the ElementNameAttribute for ObjectClass");
            Classes = new List<ObjectClass>();

            var superClassFutures = new Dictionary<ClassSet, Future<ClassSet, ObjectClass>>();
            var objectsByPseudoId = new Dictionary<ClassSet, ObjectClass>();

            foreach (var e in node.Content)
            {
                if ((from ElementNameAttribute att in elementNames where att.Name == e.Name select att).FirstOrDefault() == null)
                    throw new System.Exception("All child elements of ObjectClasses must be of type ObjectClass.");
                // The constructor is called directly so that the superclass future comes back
                // through the out parameter.
                var objectClass = new ObjectClass(this, e, out Future<ClassSet, ObjectClass> superClassFuture);

                Classes.Add(objectClass);
                // Duplicate Ids overwrite earlier entries, so only the last class with a given Id
                // can be found as a superclass.
                if (objectClass.Id != null) objectsByPseudoId[((ClassSet) objectClass.Id)] = objectClass;
                if (superClassFuture != null) superClassFutures[superClassFuture.Info] = superClassFuture;
            }
            // Linking happens after all classes are built, so a class may appear before its
            // superclass in the source.
            foreach (var objectClass in Classes)
                if (objectClass.SuperClassId != null && objectClass.Id != null && objectsByPseudoId.ContainsKey((ClassSet) objectClass.SuperClassId))
                    superClassFutures[(ClassSet) objectClass.Id].Satisfy(objectsByPseudoId[(ClassSet) objectClass.SuperClassId]);
        }

        public override DomNode ToNode()
        {
            return new DomNode(DomConstants.JalberioNamespace + ElementName, Attributes, Classes.Select(c => c.ToNode()));
        }
    }
}
