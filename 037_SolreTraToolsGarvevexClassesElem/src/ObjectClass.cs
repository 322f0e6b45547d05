/*
 * Represents one object class definition. Scalar settings such as id, version, superclass id and
 * input limits are kept as attributes, while property, view and command definitions are child
 * elements. The link to the superclass object is not resolved here: each constructor hands out a
 * future keyed by this class's own Id, and whoever satisfies it sets SuperClass. GetProperties and
 * InheritsFrom then walk that SuperClass chain, so they only see inheritance once the futures have
 * been satisfied.
 */
using System.Collections.Generic;
using System.Linq;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.Classes.Helpers;
using SolreTra.Tools.Garvevex.Useful.Xml;
using SolreTra.Tools.Useful.Collections;
using SolreTra.Tools.Useful.DataStructures;

namespace SolreTra.Tools.Garvevex.Classes.Elements
{
    [ElementName(name: "objectClass")]
    public class ObjectClass: ClassDataElement
    {
        public string Name { get { return StringAttributeHandler.Get("name", this); } set { StringAttributeHandler.Set("name", this, value); } }
        /// <summary>
        /// Id is stored as an integer attribute and converted through ushort? into ClassSet? when
        /// read.
        /// </summary>
        public ClassSet? Id { get { return (ClassSet?) (ushort?) AttributePropertyHandler<int>.Get("id", this); } set { AttributePropertyHandler<int>.Set("id", this, (int?) value); } }
        public decimal? ClassVersion { get { return AttributePropertyHandler<decimal>.Get("classVersion", this); } set { AttributePropertyHandler<decimal>.Set("classVersion", this, value); } }
        public bool? Internal { get { return BooleanAttributeHandler.Get("internal", this); } set { BooleanAttributeHandler.Set("internal", this, value); } }
        public bool? UserCreatable { get { return BooleanAttributeHandler.Get("userCreatable", this); } set { BooleanAttributeHandler.Set("userCreatable", this, value); } }
        /// <summary>
        /// The attribute name is spelled superClassid here, and the same integer-to-ClassSet
        /// conversion as Id applies.
        /// </summary>
        public ClassSet? SuperClassId { get { return (ClassSet?) (ushort?) AttributePropertyHandler<int>.Get("superClassid", this); } set { AttributePropertyHandler<int>.Set("superClassid", this, (int?) value); } }
        public decimal? SuperClassVersion { get { return AttributePropertyHandler<decimal>.Get("superClassVersion", this); } set { AttributePropertyHandler<decimal>.Set("superClassVersion", this, value); } }
        public ClassSet? BacNetClassId { get { return (ClassSet?) (ushort?) AttributePropertyHandler<int>.Get("bacnetClassid", this); } set { AttributePropertyHandler<int>.Set("bacnetClassid", this, (int?) value); } }
        public BacNetExposed? BacNetExposed { get { return (BacNetExposed?) AttributePropertyHandler<int>.Get("bacnetExposed", this); } set { AttributePropertyHandler<int>.Set("bacnetExposed", this, (int?) value); } }
        public int? Category { get { return AttributePropertyHandler<int>.Get("category", this); } set { AttributePropertyHandler<int>.Set("category", this, value); } }
        public int? MinimumInputs { get { return AttributePropertyHandler<int>.Get("minInputs", this); } set { AttributePropertyHandler<int>.Set("minInputs", this, value); } }
        public int? MaximumInputs { get { return AttributePropertyHandler<int>.Get("maxInputs", this); } set { AttributePropertyHandler<int>.Set("maxInputs", this, value); } }
        public bool? HasVariableInputs { get { return BooleanAttributeHandler.Get("hasVariableInputs", this); } set { BooleanAttributeHandler.Set("hasVariableInputs", this, value); } }
        public bool? HasVariableOutputs { get { return BooleanAttributeHandler.Get("hasVariableOutputs", this); } set { BooleanAttributeHandler.Set("hasVariableOutputs", this, value); } }
        public PropertyDefinitions PropertyDefinitions { get; private set; }
        public ViewDefinitions ViewDefinitions { get; private set; }
        public CommandDefinitions CommandDefinitions { get; private set; }
        public ObjectClass SuperClass { get; private set; }

        public IEnumerable<Property> GetProperties()
        {
            // The chain is first walked up to the root, pushing each class, so popping yields the
            // root first and the most derived class last; the chain must not loop back on itself.
            var current = this;
            var supers = new Stack<ObjectClass>();
            var props = new OneToOneOrderedDictionary<int?, Property>();

            supers.Push(current);
            while (current.SuperClass != null)
            {
                current = current.SuperClass;
                supers.Push(current);
            }

            // Later writes replace earlier ones with the same Id, so a subclass property overrides
            // an inherited one. If the root defines Ids 1 and 2 and this class redefines 2, the
            // result holds the root's 1 and this class's 2. Every class in the chain needs
            // non-null PropertyDefinitions, and every property needs an Id, or this throws.
            while (supers.Count > 0)
                foreach (var prop in supers.Pop().PropertyDefinitions.Properties)
                    props[(int) prop.Id.Value] = prop;

            // Because this is an iterator, none of the walk runs until the result is enumerated.
            foreach (var kvp in props) yield return kvp.Value;
        }

        /// <summary>
        /// Constructor that allows specifying the PropertyDefinitions,
        /// ViewDefinitions, and CommandDefinitions Explicitly.
        /// </summary>
        public ObjectClass(ClassSet id, decimal? classVersion, ClassSet? superClassId,
            out Future<ClassDataElement> parentFuture,
            PropertyDefinitions propDefs, ViewDefinitions viewDefs, CommandDefinitions commandDefs,
            out Future<ClassSet, ObjectClass> superClassFuture): base(out parentFuture)
        {
            Id = id;
            ClassVersion = classVersion;
            SuperClassId = superClassId;
            PropertyDefinitions = propDefs;
            ViewDefinitions = viewDefs;
            CommandDefinitions = commandDefs;

            // The future carries this class's own Id as its key, not SuperClassId; its callback
            // only assigns SuperClass.
            superClassFuture = new Future<ClassSet, ObjectClass>(Id.Value, (ObjectClass superClass) => { SuperClass = superClass; });
        }

        /// <summary>
        /// Constructor that parses a node into an Object Class.
        /// </summary>
        public ObjectClass(ClassDataElement parent, DomNode node,
            out Future<ClassSet, ObjectClass> superClassFuture): base(parent, node)
        {
            // Any child other than the three definition types aborts parsing; a repeated
            // definition type keeps the last one.
            foreach (var e in node.Content)
            {
                var element = ClassDataElementFactory.Create(this, e);
                if (element is PropertyDefinitions pd) PropertyDefinitions = pd;
                else if (element is ViewDefinitions vd) ViewDefinitions = vd;
                else if (element is CommandDefinitions cd) CommandDefinitions = cd;
                else throw new System.Exception("Only propertyDefs, viewDefs, and commandDefs can be children of an objectClass");
            }

            // Without an Id no future is produced, so the caller receives null and SuperClass
            // stays null.
            if (Id != null && Id != null) superClassFuture = new Future<ClassSet, ObjectClass>(Id.Value, (ObjectClass superClass) => { SuperClass = superClass; });
            else superClassFuture = null;
        }

        /// <summary>
        /// This function returns a node that represents this class.
        /// It relies on the PropertyDefinitions, ViewDefinitions,
        /// and CommandDefinitions already being set/parsed.
        /// </summary>
        public override DomNode ToNode()
        {
            // A class missing any of the three definitions cannot be written, and this throws.
            return new DomNode(
                DomConstants.JalberioNamespace + ElementName,
                Attributes,
                new DomNode[]
                {
                    PropertyDefinitions.ToNode(),
                    ViewDefinitions.ToNode(),
                    CommandDefinitions.ToNode()
                }
            );
        }

        /// <summary>
        /// Follows super class chain to determine
        /// whether or not this class inherits from
        /// the passed in class.
        /// </summary>
        public bool InheritsFrom(ClassSet testClass)
        {
            // The walk starts at this class, so a class inherits from itself. With C extending B
            // extending A, both C.InheritsFrom(A) and C.InheritsFrom(C) are true. An unresolved
            // SuperClass ends the walk and returns false.
            for (ObjectClass current = this; current != null; current = current.SuperClass)
                if (current.Id == testClass)
                    return true;
            return false;
        }
    }
}
