namespace SolreTra.Tools.Garvevex.Classes
{
    using SolreTra.Tools.Garvevex.Classes.Elements;
    using SolreTra.Tools.Garvevex.Constants;
    using SolreTra.Tools.Useful.DataStructures;
    using SolreTra.Tools.Useful.Xml;
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Linq;

    /// <summary>
    /// Indexes parsed class data by class id so property lookups can fall back through the
    /// superclass chain.
    /// </summary>
    public class Classes
    {
        /// <summary>
        /// Gets the object classes.
        /// </summary>
        /// <value>
        /// The object classes.
        /// </value>
        public ObjectClasses ObjectClasses { get; private set; }

        /// <summary>
        /// Gets the inheritance.
        /// </summary>
        /// <value>
        /// The inheritance.
        /// </value>
        private Dictionary<ClassSet, ClassSet> Inheritance { get; set; }

        /// <summary>
        /// Gets the objects.
        /// </summary>
        /// <value>
        /// The objects.
        /// </value>
        private Dictionary<ClassSet, ObjectClass> Objects { get; set; }

        /// <summary>
        /// Gets the properties.
        /// </summary>
        /// <value>
        /// The properties.
        /// </value>
        private Dictionary<KeySequence, Property> Properties { get; set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="Classes"/> class.
        /// </summary>
        /// <param name="stream">The stream.</param>
        public Classes(Stream stream)
        {
            this.Inheritance = new Dictionary<ClassSet, ClassSet>();
            this.Objects = new Dictionary<ClassSet, ObjectClass>();
            this.Properties = new Dictionary<KeySequence, Property>();

            var reader = XmlProcessor.Read(stream);

            // The root collection has no parent element, so null is passed as its parent.
            this.ObjectClasses = new ObjectClasses(null, reader);

            this.ObjectClasses.Classes.ForEach(oclass =>
            {
                // Classes without an id are kept in ObjectClasses but cannot be looked up,
                // inherited from or used for property keys.
                if (oclass.Id.HasValue)
                {
                    // A later class with the same id replaces an earlier one, and the same holds
                    // for properties keyed by class and property id.
                    this.Objects[oclass.Id.Value] = oclass;

                    if (oclass.SuperClassId.HasValue)
                    {
                        this.Inheritance[oclass.Id.Value] = oclass.SuperClassId.Value;
                    }

                    foreach (var p in oclass.PropertyDefinitions.Properties)
                    {
                        if (p.Id.HasValue)
                        {
                            // Keys combine class id and property id, so two classes can define the
                            // same property id without clashing.
                            this.Properties[new KeySequence((int)oclass.Id.Value, (int)p.Id.Value)] = p;    
                        }
                    }
                }
            });
        }

        /// <summary>
        /// Checks the class's own properties first, then recurses to its superclass; returns null
        /// once a class has no superclass entry. A cycle in the inheritance data would recurse
        /// without end.
        /// </summary>
        public Property GetProperty(ClassSet classId, AttributeSet propertyId)
        {
            if (this.Properties.TryGetValue(new KeySequence((int)classId, (int)propertyId), out var property)) return property;
            if (this.Inheritance.TryGetValue(classId, out var pid)) return this.GetProperty(pid, propertyId);
            return null;
        }

        public IEnumerable<Property> GetProperties(ClassSet classId)
        {
            // Throws when the class id is unknown, because GetClass does.
            return this.GetClass(classId).GetProperties();
        }

        /// <summary>
        /// Gets the class set.
        /// </summary>
        /// <returns></returns>
        public ObjectClass GetClass(ClassSet classId)
        {
            // Note: This ClassSet represent id of itself
            ObjectClass retValue = null;

            if (!this.Objects.TryGetValue(classId, out retValue))
            {
                // Unknown ids throw rather than return null; use Contains to test first.
                throw new Exception(string.Format("The given class ({0}) was not found in classdata.", (UInt16)classId));
            }

            return retValue;
        }

        /// <summary>
        /// Gets the <see cref="ObjectClass"/> with the specified class identifier.
        /// </summary>
        /// <value>
        /// The <see cref="ObjectClass"/>.
        /// </value>
        /// <param name="classId">The class identifier.</param>
        /// <returns>ObjectClass.</returns>
        public ObjectClass this[ClassSet classId]
        {
            get
            {
                return this.GetClass(classId);
            }
        }

        /// <summary>
        /// Determines whether [is subclass].
        /// </summary>
        /// <param name="child">The child.</param>
        /// <param name="ancestor">The ancestor.</param>
        /// <returns></returns>
        public bool InheritsFrom(ClassSet child, ClassSet ancestor)
        {
            // Throws when child is unknown; ancestor is not checked here.
            return this[child].InheritsFrom(ancestor);
        }

        /// <summary>
        /// Determines whether this instance contains the specified class identifier.
        /// </summary>
        /// <param name="classId">The class identifier.</param>
        /// <returns>
        ///   <c>true</c> if [contains] [the specified class identifier]; otherwise, <c>false</c>.
        /// </returns>
        public bool Contains(ClassSet classId)
        {
            return this.Objects.ContainsKey(classId);
        }

        /// <summary>
        /// Gets the common ancestor.
        /// </summary>
        /// <param name="classA">The class a.</param>
        /// <param name="classB">The class b.</param>
        /// <returns></returns>
        public ClassSet? GetCommonAncestor(ClassSet classA, ClassSet classB)
        {
            // Both lookups run first so an unknown id throws even when the two ids are equal.
            var a = this.GetClass(classA);
            var b = this.GetClass(classB);

            if (classA == classB) return classA;

            Graph<ClassSet> classTree = new Graph<ClassSet>();

            // While walking A's chain, returns B at once if B is A's ancestor; otherwise records
            // each child-to-superclass edge.
            for (var node = a; node != null; node = node.SuperClass)
            {
                if (node.Id == classB) return classB;

                if (node.SuperClass != null) classTree.Connect(node.Id.Value, node.SuperClass.Id.Value);
            }

            for (var node = b; node != null; node = node.SuperClass)
            {
                // Same check in the other direction: A is B's ancestor.
                if (node.Id == classA) return classA;

                if (node.SuperClass != null) classTree.Connect(node.Id.Value, node.SuperClass.Id.Value);
            }

            var candidate = classA;

            while (true)
            {
                // A node reached by two edges is where A's chain and B's chain meet. For example,
                // A to C and B to C gives C two incoming edges, so C is returned.
                if (classTree.IncomingConnections(candidate).Count() > 1)
                {
                    return candidate;
                }

                var next = classTree.OutgoingConnections(candidate).Cast<ClassSet?>().FirstOrDefault();

                // Reaching the root without a merge means the chains share no ancestor.
                if (next == null) break;

                candidate = next.Value;
            }

            return null;
        }

        /// <summary>
        /// Value-equality key over an int sequence, so new instances can be used to look up
        /// dictionary entries.
        /// </summary>
        private class KeySequence
        {
            private readonly int[] keys;

            public KeySequence(params int[] keys)
            {
                this.keys = keys;
            }

            public override bool Equals(object obj)
            {
                if (!(obj is KeySequence)) return false;

                var other = (KeySequence)obj;

                if (this.keys.Length != other.keys.Length) return false;

                for (var i = 0; i < this.keys.Length; i++)
                {
                    if (this.keys[i] != other.keys[i]) return false;
                }

                return true;
            }

            public override int GetHashCode()
            {
                var hash = 17;

                foreach (var k in this.keys)
                {
                    // Unchecked arithmetic lets the hash wrap on overflow without throwing. For
                    // keys (1, 2): (17*13+1)*13+2 = 2888.
                    hash = hash * 13 + k;
                }

                return hash;
            }
        }
    }
}
