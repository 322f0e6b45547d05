using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Xml.Linq;
using Garvevex.Components.Soap.Components;
using Garvevex.Components.Soap.Constants;

namespace Garvevex.Components.Soap.Containers
{
    /// <summary>
    /// Represents the definition of a SOAP envelope.
    /// </summary>
    public class SoapEnvelope : SoapContainer
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="SoapEnvelope"/> class.
        /// </summary>
        /// <param name="ns">The  namespace for the envelope.</param>
        /// <param name="header">A header for the envelope.</param>
        /// <param name="body">A body for the envelope.</param>
        /// <param name="attributes">The attributes collection to define parameters for the envelope.</param>
        /// <param name="namespaces">The namespaces collection to define namespaces used in the envelope.</param>
        public SoapEnvelope(SoapNamespace ns, SoapHeader? header, SoapBody body, IEnumerable<XAttribute>? attributes, IEnumerable<SoapNamespace>? namespaces) : base(attributes, GetNamespaces(ns, namespaces))
        {
            // The base constructor has already run with these arguments, so a null namespace is
            // only rejected here, after GetNamespaces returned the extra namespaces unfiltered.
            Namespace = ns ?? throw new SoapException(SoapErrors.EmptyNamespace);
            Body = body ?? throw new SoapException(SoapErrors.EmptyBody);
            Header = header;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="SoapEnvelope"/> class.
        /// </summary>
        /// <param name="ns">The  namespace for the envelope.</param>
        /// <param name="body">A body for the envelope.</param>
        public SoapEnvelope(SoapNamespace ns, SoapBody body) : this(ns, null, body, null, null)
        {
        }

        /// <summary>
        /// Gets the namespace for the envelope.
        /// </summary>
        public SoapNamespace Namespace { get; }

        /// <summary>
        /// Gets the header for the envelope.
        /// </summary>
        public SoapHeader? Header { get; }

        /// <summary>
        /// Gets the body for the envelope.
        /// </summary>
        public SoapBody Body { get; }

        /// <summary>
        /// Gets the envelope represented in an XML.
        /// </summary>
        /// <returns>A envelope represented in an XML.</returns>
        public XElement ToXml()
        {
            var ns = Namespace.Uri;
            // The envelope's own prefix is declared first; GetNamespaces has already removed other
            // entries with that prefix, so it is not declared twice.
            var envelope = new XElement(ns + SoapNames.EnvelopeElement, new XAttribute(XNamespace.Xmlns + Namespace.Prefix.LocalName, Namespace.Uri));

            if (Namespaces.Any())
            {
                envelope.Add(Namespaces.Select(xns => new XAttribute(XNamespace.Xmlns + xns.Prefix.LocalName, xns.Uri)));
            }

            foreach (var attribute in Attributes)
            {
                envelope.Add(
                    attribute.Name.Namespace == XNamespace.None
                        ? new XAttribute(ns + attribute.Name.LocalName, attribute.Value)
                        : attribute
                );
            }

            // The header is optional and, when present, always comes before the body, as SOAP
            // requires.
            if (Header is not null)
            {
                envelope.Add(Header.ToXml(ns));
            }

            envelope.Add(Body.ToXml(ns));

            return envelope;
        }

        /// <summary>
        /// Creates a new instance of the <see cref="SoapEnvelope"/> class.
        /// </summary>
        /// <param name="header">A header for the envelope.</param>
        /// <param name="body">A body for the envelope.</param>
        /// <param name="attributes">The attributes collection to define parameters for the envelope.</param>
        /// <param name="namespaces">The namespaces collection to define namespaces used in the envelope.</param>
        /// <returns>A new instance of the <see cref="SoapEnvelope"/> class.</returns>
        public static SoapEnvelope Create(SoapHeader? header, SoapBody body, IEnumerable<XAttribute>? attributes, IEnumerable<SoapNamespace>? namespaces)
        {
            var attributesList = attributes?.ToList() ?? new List<XAttribute>();
            var namespacesList = namespaces?.ToList() ?? new List<SoapNamespace>();

            // The encoding-style attribute is unqualified, so ToXml places it in the envelope
            // namespace.
            attributesList.Add(new XAttribute(SoapNames.EncodingStyleAttribute, SoapValues.EncodingStyleAttribute));
            // The schema namespaces are appended after the caller's, so a caller namespace with
            // the same prefix wins the de-duplication.
            namespacesList.AddRange(
                new List<SoapNamespace>()
                    {
                        new SoapNamespace(SoapNames.SchemaNamespacePrefix, SoapValues.SchemaNamespaceUri),
                        new SoapNamespace(SoapNames.SchemaInstanceNamespacePrefix, SoapValues.SchemaInstanceNamespaceUri)
                    }
            );

            return new SoapEnvelope(new SoapNamespace(SoapNames.EnvelopeNamespacePrefix, SoapValues.EnvelopeNamespaceUri), header, body, attributesList, namespacesList);
        }

        /// <summary>
        /// Creates a new instance of the <see cref="SoapEnvelope"/> class.
        /// </summary>
        /// <param name="header">A header for the envelope.</param>
        /// <param name="body">A body for the envelope.</param>
        /// <returns>A new instance of the <see cref="SoapEnvelope"/> class.</returns>
        public static SoapEnvelope Create(SoapHeader? header, SoapBody body)
        {
            return Create(header, body, null, null);
        }

        /// <summary>
        /// Creates a new instance of the <see cref="SoapEnvelope"/> class.
        /// </summary>
        /// <param name="body">A body for the envelope.</param>
        /// <returns>A new instance of the <see cref="SoapEnvelope"/> class.</returns>
        public static SoapEnvelope Create(SoapBody body)
        {
            return Create(null, body, null, null);
        }

        private static IEnumerable<SoapNamespace> GetNamespaces(SoapNamespace ns, IEnumerable<SoapNamespace>? namespaces)
        {
            // Drops caller namespaces that reuse the envelope prefix so that prefix keeps pointing
            // at the envelope namespace.
            return ns is not null
                ? namespaces?.Where(xns => xns.Prefix != ns.Prefix) ?? new List<SoapNamespace>()
                : namespaces;
        }
    }
}
