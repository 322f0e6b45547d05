using System.Collections.Generic;
using System.Xml.Linq;
using Garvevex.Components.Soap.Components;
using Garvevex.Components.Soap.Utilities;

namespace Garvevex.Components.Soap.Containers
{
    /// <summary>
    /// Represents the definition of a SOAP container.
    /// </summary>
    public abstract class SoapContainer
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="SoapContainer"/> class.
        /// </summary>
        /// <param name="attributes">The attributes collection to define parameters for the container.</param>
        /// <param name="namespaces">The namespaces collection to define namespaces used in the container.</param>
        protected SoapContainer(IEnumerable<XAttribute>? attributes, IEnumerable<SoapNamespace>? namespaces)
        {
            // Both lists are normalized here so derived types can enumerate them without null
            // checks.
            Attributes = ListHelper.GetAttributes(attributes);
            // Namespaces are de-duplicated by prefix, first entry winning.
            Namespaces = ListHelper.GetNamespaces(namespaces);
        }

        /// <summary>
        /// Gets the attributes collection.
        /// </summary>
        public IReadOnlyList<XAttribute> Attributes { get; }

        /// <summary>
        /// Gets the namespaces collection.
        /// </summary>
        public IReadOnlyList<SoapNamespace> Namespaces { get; }
    }
}
