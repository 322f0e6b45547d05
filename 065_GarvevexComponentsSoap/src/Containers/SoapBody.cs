using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using Garvevex.Components.Soap.Components;
using Garvevex.Components.Soap.Constants;
using Garvevex.Components.Soap.Utilities;

namespace Garvevex.Components.Soap.Containers
{
    /// <summary>
    /// The definition of a SOAP Body.
    /// </summary>
    public class SoapBody : SoapContainer
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="SoapBody"/> class.
        /// </summary>
        /// <param name="elements">The elements collection to wrap the data.</param>
        /// <param name="attributes">The attributes collection to define parameters for the elements collection.</param>
        /// <param name="namespaces">The namespaces collection to define namespaces used in the wrapping elements collection.</param>
        public SoapBody(IEnumerable<XElement> elements, IEnumerable<XAttribute>? attributes, IEnumerable<SoapNamespace>? namespaces) : base(attributes, namespaces)
        {
            Elements = ListHelper.GetElements(elements);
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="SoapBody"/> class.
        /// </summary>
        /// <param name="elements">The elements collection to wrap the data.</param>
        public SoapBody(IEnumerable<XElement> elements) : this(elements, null, null)
        {

        }

        /// <summary>
        /// Initializes a new instance of the <see cref="SoapBody"/> class.
        /// </summary>
        /// <param name="element">The element to wrap the data.</param>
        public SoapBody(XElement element) : this(new[] { element }, null, null)
        {

        }

        /// <summary>
        /// Gets the wrapping elements collection.
        /// </summary>
        public IReadOnlyList<XElement> Elements { get; }

        /// <summary>
        /// Gets the body represented in an XML.
        /// </summary>
        /// /// <param name="ns">The node's namespace.</param>
        /// <returns>A body represented in an XML.</returns>
        public XElement ToXml(XNamespace ns)
        {
            // The namespace is required because the Body element and any unqualified attributes
            // are placed in it.
            if (ns is null)
            {
                throw new SoapException(SoapErrors.EmptyNamespace);
            }

            var body = new XElement(ns + SoapNames.BodyElement);

            if (Namespaces.Any())
            {
                // Each namespace becomes an xmlns:prefix declaration on the Body element itself.
                body.Add(Namespaces.Select(xns => new XAttribute(XNamespace.Xmlns + xns.Prefix.LocalName, xns.Uri)));
            }

            foreach (var attribute in Attributes)
            {
                // Unqualified attributes are moved into the envelope namespace; attributes that
                // already have a namespace are added unchanged.
                body.Add(
                    attribute.Name.Namespace == XNamespace.None
                        ? new XAttribute(ns + attribute.Name.LocalName, attribute.Value)
                        : attribute
                );
            }

            if (Elements.Any())
            {
                body.Add(Elements);
            }

            return body;
        }
    }
}
