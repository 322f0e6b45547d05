using System;
using System.Xml;

namespace SolreTra.Garvevex.DataAccess.DataTypes
{
    /// <summary>
    /// Represents a Garvevex Attribute Reference.
    /// </summary>
    [Serializable]
    [GarvevexSerializableValue(new string[] { "attrref" })]
    public class GarvevexAttributeReference : CustomSerializableObject
    {
        private string reference;
        private ushort attrId;
        private string dictionaryAttrName;
        private string refUserName;
        private GarvevexBACoid bacOid;
        private string devNetworkAddress;
        private GarvevexBACoid devBacOid;

        /// <summary>
        /// Initializes a new instance of the <see cref="GarvevexAttributeReference"/> class.
        /// </summary>
        protected internal GarvevexAttributeReference() : base()
        {
            this.reference = null;
            // 65535 marks the attribute id as unset. Serialize omits the "id" attribute for this
            // value, and Deserialize keeps it when "id" is absent or empty, so a real id of 65535
            // cannot round-trip.
            this.attrId = (ushort)65535; // invalid number
            this.dictionaryAttrName = null;
            this.refUserName = null;
            this.bacOid = null;
            this.devNetworkAddress = null;
            this.devBacOid = null;
        }

        /// <summary>
        /// This constructor should only be used internally by FCAccess.
        /// </summary>
        protected internal GarvevexAttributeReference(FullyQualifiedReference reference, ushort attrId, string dictionaryAttrName, string refUserName, GarvevexBACoid bacOid, string devNetworkAddress, GarvevexBACoid devBacOid) : base()
        {
            this.reference = reference.ToString();
            this.attrId = attrId;
            this.dictionaryAttrName = dictionaryAttrName;
            this.refUserName = refUserName;
            this.bacOid = bacOid;
            this.devNetworkAddress = devNetworkAddress;
            this.devBacOid = devBacOid;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="GarvevexAttributeReference"/> class.
        /// </summary>
        /// <remarks>This constructor should only be used internally by FCAccess.</remarks>
        /// <param name="reference">Reference.</param>
        protected internal GarvevexAttributeReference(FullyQualifiedReference reference) : base()
        {
            // The reference argument must not be null, because ToString is called on it directly.
            this.reference = reference.ToString();
            this.attrId = (ushort)65535; // invalid number
            this.dictionaryAttrName = null;
            this.refUserName = null;
            this.bacOid = null;
            this.devNetworkAddress = null;
            this.devBacOid = null;
        }

        /// <summary>
        /// Gets or sets the reference string.
        /// </summary>
        /// <value>The reference string.</value>
        protected internal string ReferenceString { get { return this.reference; } set { this.reference=value; } }

        /// <summary>
        /// Gets or sets the reference.
        /// </summary>
        /// <value>The reference.</value>
        protected internal FullyQualifiedReference Reference { get { return FullyQualifiedReference.Parse(this.reference); } set { this.reference = value.ToString(); } }

        /// <summary>
        /// Gets or sets the attribute identifier.
        /// </summary>
        /// <value>The attribute identifier.</value>
        protected internal ushort AttributeId { get { return this.attrId; } set { this.attrId=value; } }

        /// <summary>
        /// Gets or sets the name of the attribute.
        /// </summary>
        /// <value>The name of the attribute.</value>
        protected internal string AttributeName { get { return this.dictionaryAttrName; } set { this.dictionaryAttrName = value; } }

        /// <summary>
        /// Gets or sets the name of the reference user.
        /// </summary>
        /// <value>The name of the reference user.</value>
        protected internal string ReferenceUserName { get { return this.refUserName; } set { this.refUserName=value; } }

        /// <summary>
        /// Gets or sets the reference BACnet oid.
        /// </summary>
        /// <value>The reference BACnet oid.</value>
        protected internal GarvevexBACoid ReferenceBACnetOid { get { return this.bacOid; } set { this.bacOid=value; } }

        /// <summary>
        /// Gets or sets the device network address.
        /// </summary>
        /// <value>The device network address.</value>
        protected internal string DeviceNetworkAddress { get { return this.devNetworkAddress; } set { this.devNetworkAddress=value; } }

        /// <summary>
        /// Gets or sets the device BACnet oid.
        /// </summary>
        /// <value>The device BACnet oid.</value>
        protected internal GarvevexBACoid DeviceBACnetOid { get { return this.devBacOid; } set { this.devBacOid=value; } }

        /// <summary>
        /// Returns an XmlString that represents the current object.
        /// </summary>
        /// <returns>An XmlString that represents the current object.</returns>
        public override string ToString()
        {
            return Serialize().ToString();
        }

        /// <summary>
        /// Returns whether the values of the current object and the parameter object is equal.
        /// </summary>
        /// <param name="obj">The object to compare.</param>
        /// <returns>Whether the values of the current object and the parameter object is equal.</returns>
        public override bool Equals(object obj)
        {
            if (obj == null)
                return false;

            if (this.GetType() != obj.GetType())
                return false;

            GarvevexAttributeReference garvevexAttributeReference = (GarvevexAttributeReference)obj;
            // Only the reference string (ordinal comparison) and the attribute id decide equality.
            // Name, item name, BACnet ids and address are ignored, so two instances that differ
            // only in those count as equal.
            return this.reference.Equals(garvevexAttributeReference.reference) && this.attrId.Equals(garvevexAttributeReference.attrId) ? true : false;
        }

        /// <summary>
        /// Overload stub for == operator.
        /// </summary>
        /// <param name="ref1">A garvevex attribute reference.</param>
        /// <param name="ref2">A garvevex attribute reference.</param>
        /// <returns>Whether the values of the current object and the parameter object is equal.</returns>
        public static bool operator ==(GarvevexAttributeReference ref1, GarvevexAttributeReference ref2)
        {
            // ReferenceEquals is used instead of == because == inside this operator would call the
            // operator itself and recurse.
            if (System.Object.ReferenceEquals(ref1, null) && System.Object.ReferenceEquals(ref2, null))
            {
                //both null
                return true;
            }

            if (System.Object.ReferenceEquals(ref1, null) != System.Object.ReferenceEquals(ref2, null))
            {
                //only one is null
                return false;
            }

            // Both operands are non-null here, so the instance Equals can be called without a null
            // check.
            return ref1.Equals(ref2);
         }

        /// <summary>
        /// Overload stub for != operator.
        /// </summary>
        /// <param name="ref1">A garvevex attribute reference.</param>
        /// <param name="ref2">A garvevex attribute reference.</param>
        /// <returns>Whether the values of the current object and the parameter object is not equal.</returns>
        public static bool operator !=(GarvevexAttributeReference ref1, GarvevexAttributeReference ref2)
        {
            // This delegates to == so that the null handling stays in one place.
            return !(ref1 == ref2);
        }

        /// <summary>
        /// Returns the hash code.
        /// </summary>
        /// <returns>Hash code.</returns>
        public override int GetHashCode()
        {
            // The hash is computed over the reference string and the attribute id, the same
            // fields that Equals compares, concatenated as text.
            return (reference.ToString()
                     +attrId.ToString()).GetHashCode();
        }

        /// <summary>
        /// Serializes this instance to XML.
        /// </summary>
        /// <param name="wrtr">The XmlWriter containing the XML to write.</param>
        public override void Serialize(XmlWriter wrtr)
        {
            try
            {
                wrtr.WriteRaw("");
                wrtr.WriteStartElement("attrref");

                // The sentinel id is left out rather than written, so an instance that never got
                // an id does not gain one after a round trip.
                if (this.attrId!=65535)
                {
                    wrtr.WriteAttributeString("id",this.attrId.ToString());
                }

                // Each optional field becomes an attribute only when it is set. The attribute
                // names must stay in step with the keys that Deserialize reads.
                if (this.dictionaryAttrName!=null)
                {
                    wrtr.WriteAttributeString("name",this.dictionaryAttrName);
                }

                if (this.refUserName!=null)
                {
                    wrtr.WriteAttributeString("itemName",this.refUserName);
                }

                if (this.bacOid!=null)
                {
                    wrtr.WriteAttributeString("BACoid",this.bacOid.ToString());
                }

                if (this.devNetworkAddress!=null)
                {
                    wrtr.WriteAttributeString("address",this.devNetworkAddress);
                }

                if (this.devBacOid!=null)
                {
                    wrtr.WriteAttributeString("devBACoid",this.devBacOid.ToString());
                }

                // XmlWriter accepts attributes only before element content, so every
                // WriteAttributeString call must come before this text is written.
                wrtr.WriteString(this.reference);

                wrtr.WriteEndElement();
            }
            finally
            {
                // The flush runs even if a write throws, so whatever was already written reaches
                // the underlying output.
                wrtr.Flush();
            }
        }

        /// <summary>
        /// Deserializes the specified XML.
        /// </summary>
        /// <param name="xmlRepresentation">Xml representation.</param>
        /// <returns>A new object deserialized from XML.</returns>
        public static GarvevexAttributeReference Deserialize(string xmlRepresentation)
        {
            return Deserialize(CustomSerializableObject.InitDeserialize(xmlRepresentation));
        }

        /// <summary>
        /// Deserialize the value from an XmlReader.
        /// </summary>
        /// <returns>The newly deserialized value.</returns>
        /// <param name="rdr">The XmlReader to use for deserialization.</param>
        public static GarvevexAttributeReference Deserialize(XmlReader rdr)
        {
            bool isStartElement;
            try
            {
                isStartElement = rdr.IsStartElement("attrref");
            }
            catch (XmlException e)
            {
                throw new XmlException("This is not valid GarvevexDate XML.", e);
            }

            if (!isStartElement)
            {
                throw new XmlException("The root element of the XML string passed to this method is expected to be <date>", null);
            }

            GarvevexAttributeReference retAttrRef = new GarvevexAttributeReference();

            string idStr = rdr.GetAttribute("id");
            // An empty "id" attribute is treated like a missing one, and the id stays at 65535.
            // ushort.Parse throws on non-numeric text or on values above 65535.
            if (!string.IsNullOrEmpty(idStr))
            {
                retAttrRef.attrId=ushort.Parse(idStr);
            }

            // All attributes must be read before ReadElementContentAsString. That call moves the
            // reader past the element, and attributes read afterwards would come from a different
            // node.
            retAttrRef.dictionaryAttrName=rdr.GetAttribute("name");
            retAttrRef.ReferenceUserName=rdr.GetAttribute("itemName");
            retAttrRef.DeviceNetworkAddress=rdr.GetAttribute("address");

            string tmp = rdr.GetAttribute("BACoid");
            // A missing BACnet attribute leaves the field null, matching Serialize, which writes
            // the attribute only when the field is non-null.
            if (tmp!=null)
            {
                retAttrRef.bacOid=new GarvevexBACoid(tmp);
            }

            tmp = rdr.GetAttribute("devBACoid");
            if (tmp!=null)
            {
                retAttrRef.devBacOid=new GarvevexBACoid(tmp);
            }

            // The element content becomes the reference string. This call also advances the reader
            // to the node after </attrref>.
            retAttrRef.reference=rdr.ReadElementContentAsString();

            return retAttrRef;
        }
    }
}
