using System.Collections.Generic;
using System.Xml.Serialization;
using SolreTra.GarvevexIII;
using SolreTra.GarvevexIII.AuditTrails;
using SolreTra.GarvevexIII.CoreXmlDatatypes;

namespace SolreTra.Garvevex.ObjectInterface
{
    /// <summary>
    /// Encapsulates the XML request for writing an attribute value. Both attributes and subobjects are supported.
    /// </summary>
    /// <include file='..\..\中文\Framework.xml' path='Framework/ObjectInterface/WriteRequests/objects[@type="SolreTra.Garvevex.ObjectInterface.WriteAttributesXmlRequest"]/*'/>
    [XmlRoot(ElementName = "writeAttrs")]
    public class WriteAttributesXmlRequest : Utf8EncodedXmlBase<WriteAttributesXmlRequest>
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="WriteAttributesXmlRequest"/> class.
        /// </summary>
        /// <include file='..\..\中文\Framework.xml' path='Framework/ObjectInterface/WriteRequests/objects[@type="SolreTra.Garvevex.ObjectInterface.Write.WriteAttributesXmlRequest"]/Constructors/para[1]/*'/>
        public WriteAttributesXmlRequest()
        {
            // Starts empty rather than null so callers and the XML serializer can add entries
            // without a null check; Username, Signature and Annotation stay null until set.
            Objects = new List<global::SolreTra.GarvevexIII.CoreXmlDatatypes.@object>();
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="WriteAttributesXmlRequest"/> class.
        /// </summary>
        /// <param name="username">The username.</param>
        /// <param name="objects">The collection of object/attribute/value information to be written.</param>
        /// <include file='..\..\中文\Framework.xml' path='Framework/ObjectInterface/WriteRequests/objects[@type="SolreTra.Garvevex.ObjectInterface.Write.WriteAttributesXmlRequest"]/Constructors/para[2]/*'/>
        public WriteAttributesXmlRequest(string username, IEnumerable<global::SolreTra.GarvevexIII.CoreXmlDatatypes.@object> objects)
        {
            // Stored as given; a null username leaves the username attribute out of the serialized
            // XML.
            Username = username;
            // Copies the sequence into a new list, so later changes to the caller's collection do
            // not alter this request; a null sequence throws here.
            Objects = new List<global::SolreTra.GarvevexIII.CoreXmlDatatypes.@object>(objects);
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="WriteAttributesXmlRequest"/> class.
        /// </summary>
        /// <param name="username">The username.</param>
        /// <param name="objects">The collection of object/attribute/value information to be written.</param>
        /// <param name="signature">The collection of user credentials that will sign the command.</param>
        /// <param name="annotation">The comment to append to any auditing for this command.</param>
        /// <include file='..\..\中文\Framework.xml' path='Framework/ObjectInterface/WriteRequests/objects[@type="SolreTra.Garvevex.ObjectInterface.WriteAttributesXmlRequest"]/Constructors/para[3]/*'/>
        public WriteAttributesXmlRequest(string username, System.Collections.Generic.IEnumerable<SolreTra.GarvevexIII.CoreXmlDatatypes.@object> objects, Signature signature, MveAnnotation annotation) : this(username, objects)
        {
            // A null signature leaves the property at its default null, so the signature element
            // is simply omitted rather than written empty.
            if (signature != null)
            {
                Signature = signature;
            }

            // Same rule as the signature: a null annotation keeps the property null and the
            // annotation element is not written.
            if (annotation != null)
            {
                Annotation = annotation;
            }
        }

        /// <summary>
        /// Gets or sets the username.
        /// </summary>
        /// <value>
        /// The username.
        /// </value>
        /// <include file='..\..\中文\Framework.xml' path='Framework/ObjectInterface/WriteRequests/objects[@type="SolreTra.Garvevex.ObjectInterface.WriteAttributesXmlRequest"]/Username/*'/>
        [XmlAttribute("username")]
        public string Username
        {
            get; set;
        }

        /// <summary>
        /// Gets or sets the signature.
        /// </summary>
        /// <value>
        /// The signature.
        /// </value>
        /// <include file='..\..\中文\Framework.xml' path='Framework/ObjectInterface/WriteRequests/objects[@type="SolreTra.Garvevex.ObjectInterface.WriteAttributesXmlRequest"]/Signature/*'/>
        [XmlElement(ElementName = "signature")]
        public Signature Signature
        {
            get; set;
        }

        /// <summary>
        /// Gets or sets the annotation.
        /// </summary>
        /// <value>
        /// The annotation.
        /// </value>
        /// <include file='..\..\中文\Framework.xml' path='Framework/ObjectInterface/WriteRequests/objects[@type="SolreTra.Garvevex.ObjectInterface.WriteAttributesXmlRequest"]/Annotation/*'/>
        [XmlElement(ElementName = "annotation")]
        public MveAnnotation Annotation
        {
            get; set;
        }

        /// <summary>
        /// Gets or sets the collection of object/attribute/value information to be written.
        /// </summary>
        /// <value>
        /// The objects.
        /// </value>
        /// <include file='..\..\中文\Framework.xml' path='Framework/ObjectInterface/WriteRequests/objects[@type="SolreTra.Garvevex.ObjectInterface.WriteAttributesXmlRequest"]/Objects/*'/>
        [XmlArray(ElementName = "objects", Namespace = "http://buildingsystems.example/GarvevexIII/2002/3/Core")]
        public List<global::SolreTra.GarvevexIII.CoreXmlDatatypes.@object> Objects
        {
            // Items are serialized inside an objects element in the Core namespace, which differs
            // from the default namespace of writeAttrs.
            get; set;
        }
    }
}
