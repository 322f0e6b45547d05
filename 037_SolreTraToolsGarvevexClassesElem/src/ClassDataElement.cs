namespace SolreTra.Tools.Garvevex.Classes.Elements
{
    using SolreTra.Tools.Garvevex.Classes.Helpers;
    using SolreTra.Tools.Useful.DataStructures;
    using SolreTra.Tools.Useful.Xml;
    using System;
    using System.Linq;

    /// <summary>
    /// Base class for XML-backed elements; typed properties read and write the Attributes
    /// collection directly.
    /// </summary>
    public abstract class ClassDataElement : IClassDataElement
    {
        public abstract DomNode ToNode();

        /// <summary>
        /// Gets the attributes.
        /// </summary>
        /// <value>
        /// The attributes.
        /// </value>
        public ClassDataElementAttributesCollection Attributes { get; private set; }

        /// <summary>
        /// Gets the parent.
        /// </summary>
        /// <value>
        /// The parent.
        /// </value>
        public ClassDataElement Parent { get; private set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="ClassDataElement" /> class.
        /// </summary>
        /// <param name="parentFuture">The future that assigns the parent.</param>
        public ClassDataElement(out Future<ClassDataElement> parentFuture)
        {
            this.Attributes = new ClassDataElementAttributesCollection();
            // The parent is unknown at construction, so the caller gets a future that sets it
            // later. Parent stays null until that future is satisfied.
            parentFuture = new Future<ClassDataElement>(p => this.Parent = p);
        }

        public ClassDataElement(ClassDataElement parent, DomNode node)
        {
            this.Parent = parent;
            // Attributes are taken from the node, so any unknown attributes also survive a round
            // trip through ToNode.
            this.Attributes = new ClassDataElementAttributesCollection(node.Attributes);
        }

        /// <summary>
        /// As this instance.
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <returns></returns>
        public T As<T>() where T : ClassDataElement
        {
            return this as T;
        }

        /// <summary>
        /// Gets the name of the element.
        /// </summary>
        /// <value>
        /// The name of the element.
        /// </value>
        public string ElementName
        {
            get
            {
                var t = this.GetType();
                ElementNameAttribute attribute = null;

                // Inherited element-name attributes are included, so a subclass without its own
                // attribute uses its base class's name.
                foreach (ElementNameAttribute a in t.GetCustomAttributes(typeof(ElementNameAttribute), true).Cast<ElementNameAttribute>())
                {
                    if (attribute == null) // default to the first attribute
                    {
                        attribute = a;
                    }

                    // A preferred name wins over the first one found, and the search stops there.
                    if (a.PreferForSerializing)
                    {
                        attribute = a;
                        break;
                    }
                }

                if (attribute != null)
                {
                    return attribute.Name;
                }

                // Every concrete element must carry an element-name attribute, or serialization
                // fails here.
                throw new InvalidOperationException("ClassDataElement does not have an ElementNameAttribute.");
            }
        }
    }
}
