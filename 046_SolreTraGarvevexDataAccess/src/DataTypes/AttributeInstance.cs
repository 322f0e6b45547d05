#region Using Directives

using System;
using System.Diagnostics;
using System.Globalization;
using System.Text;
using System.Xml;
using SolreTra.GarvevexIII.Constants;

#endregion

namespace SolreTra.Garvevex.DataAccess.DataTypes
{
    /// <summary>
    /// Represents an instance of an attribute of a Garvevex object.
    /// </summary>
    /// <remarks>
    /// <para>An AttributeInstance object consist of the following:</para>
    /// <list type="bullet">
    /// <item>An ID number identifying a Garvevex object attribute.</item>
    /// <item>A value containing a Garvevex object attribute's value.</item>
    /// <item>An optional priority number.</item>
    /// <item>An optional UniqueProp object.</item>
    /// </list></remarks>
    [Serializable]
    [GarvevexSerializableValue(new string[] { "property" })]
    public class AttributeInstance: CustomSerializableObject
    {
        #region Private fields

        private ClassAttr id;
        private object val;
        private GarvevexUniqueProp uniqueProp;

        #endregion

        #region Public fields

        /// <summary>
        /// Gets/Sets the ID number of the Garvevex attribute.
        /// </summary>
        public ushort IdNumber
        {
            get
            {
                return (ushort) id;
            }
            set
            {
                id = (ClassAttr) value;
            }
        }

        /// <summary>
        /// Gets/Sets the id as a ClassAttr type.
        /// </summary>
        public ClassAttr Id
        {
            get
            {
                return id;
            }
            set
            {
                id = value;
            }
        }

        /// <summary>
        /// Gets/Sets the priority.
        /// </summary>
        /// <value>The priority.</value>
        public Nullable<byte> Priority { get; set; }

        /// <summary>
        /// Gets/Sets the UniqueProp.
        /// </summary>
        public GarvevexUniqueProp UniqueProp
        {
            get
            {
                return uniqueProp;
            }
            set
            {
                uniqueProp = value;
            }
        }

        /// <summary>
        /// Gets/Sets the value.
        /// </summary>
        /// <value>The value.</value>
        public Object Value
        {
            get
            {
                return val;
            }
            set
            {
                val = value;
            }
        }

        #endregion

        #region CustomSerializableObject implementation

        /// <summary>
        /// Serializes the current object to the XML writer given.
        /// </summary>
        /// <param name="wrtr">The XML writer to write to.</param>
        public override void Serialize(XmlWriter wrtr)
        {
            try
            {
                // AssemblyInfo is written with WriteRaw, so it goes out unescaped and ahead of the
                // property element rather than inside it.
                wrtr.WriteRaw(this.AssemblyInfo);
                wrtr.WriteStartElement("property");
                wrtr.WriteAttributeString("id", this.IdNumber.ToString());
                // The priority attribute is left out entirely when there is no priority. It is
                // written with the invariant culture so that Deserialize can read it back with
                // NumberStyles.None.
                if (Priority.HasValue)
                {
                    wrtr.WriteAttributeString("priority", Priority.Value.ToString(CultureInfo.InvariantCulture));
                }
                wrtr.WriteStartElement("data");
                // The uniqueProp must be written before the value inside data, because Deserialize
                // reads a uniqueProp element first and treats the next element as the value.
                if (uniqueProp != null)
                {
                    SerializeGarvevexValue(uniqueProp, wrtr);
                }
                SerializeGarvevexValue(val, wrtr);
                wrtr.WriteEndElement();
                wrtr.WriteEndElement();
            }
            finally
            {
                // Flush runs in finally so whatever was written reaches the underlying output even
                // when a write throws.
                wrtr.Flush();
            }
        }

        /// <summary>
        /// Create an AttributeInstance object from string XML representation.
        /// </summary>
        /// <param name="xmlRepresentation">The XML string to deserialize.</param>
        /// <returns>The AttributeInstance object from the string.</returns>
        public static AttributeInstance Deserialize
            (
                String xmlRepresentation
            )
        {
            return Deserialize (InitDeserialize (xmlRepresentation));
        }

        /// <summary>
        /// Builds an AttributeInstance from an XML object
        /// </summary>
        /// <param name="rdr">The XML reader containing the string to 
        /// deserialize.</param>
        /// <returns>The AttributeInstance object from the XML object.</returns>
        /// <exception cref="System.Xml.XmlException">
        /// Thrown when the XML given isn't correct for this
        /// object or is missing from a required element.
        /// </exception>
        public static AttributeInstance Deserialize(XmlReader rdr)
        {
            AttributeInstance retVal;
            string tempString;
            bool isProperty;
            try
            {
                // IsStartElement moves the reader past whitespace and comments to the first
                // content node. Malformed input throws here, and that error is wrapped as the
                // inner exception.
                isProperty = rdr.IsStartElement("property");
            }
            catch (XmlException xmle)
            {
                throw new XmlException("This is not valid AttributeInstance XML.", xmle);
            }
            if (!isProperty)
            {
                throw new XmlException("The root element of the XML string passed to this method is expected to be " + "<property>");
            }
            // The id given here is replaced by the parsed id below. Value stays null when no value
            // element is found.
            retVal = new AttributeInstance(ClassAttr.AttrNone, null);
            tempString = rdr.GetAttribute("id");
            if (tempString == null)
            {
                Trace.WriteLine(TraceLevel.Error, "XML is malformed. A property element does not have an id attribute.", "AttributeInstance", "Deserialize");
                throw new XmlException("XML is malformed. A property element does not have an id attribute.");
            }

            // A non-numeric id, or one above 65535 such as "70000", throws FormatException or
            // OverflowException here rather than XmlException.
            retVal.IdNumber = UInt16.Parse(tempString);
            tempString = rdr.GetAttribute("priority");
            if (!string.IsNullOrEmpty(tempString))
            {
                byte b;
                // NumberStyles.None accepts digits only, so "-1", " 5" and "+5" are rejected, as
                // is "256" because it overflows a byte. "255" gives 255.
                if (byte.TryParse(tempString, NumberStyles.None, CultureInfo.InvariantCulture, out b))
                {
                    retVal.Priority = b;
                }
                else
                {
                    string errMsg = "The priority string " + tempString + " is invalid.";
                    Trace.WriteLine(TraceLevel.Error, errMsg, "AttributeInstance", "Deserialize");
                    throw new XmlException(errMsg);
                }
            }
            // An empty element such as <property id="1"/> has no data. ReadStartElement consumes
            // it, and Value is left null.
            if (!rdr.IsEmptyElement)
            {
                int propDepth = rdr.Depth;
                while (rdr.Read())
                {
                    // The property's own end tag, reached without a value, ends an element such
                    // as <property id="1"></property>; Value is left null.
                    if (rdr.MoveToContent() == XmlNodeType.EndElement && rdr.Depth == propDepth)
                    {
                        rdr.ReadEndElement();
                        break;
                    }
                    if (rdr.IsStartElement())
                    {
                        if (rdr.LocalName == "uniqueProp")
                        {
                            // After the uniqueProp element, one more Read moves the reader onto
                            // the value element. The end of the input at that point is reported as
                            // missing data.
                            retVal.UniqueProp = (GarvevexUniqueProp) DeserializeGarvevexValue(rdr);
                            if (!rdr.Read())
                            {
                                throw new XmlException("missing data");
                            }
                        }
                        // The data wrapper element itself is skipped. Any other start element is
                        // taken as the value.
                        if (rdr.LocalName != "data")
                        {
                            retVal.Value = DeserializeGarvevexValue(rdr);
                            // The closing data and property tags are consumed so that the reader
                            // ends up after </property>. This lets callers read the next sibling.
                            rdr.MoveToContent();
                            if
                            (
                                rdr.NodeType == XmlNodeType.EndElement &&
                                rdr.LocalName == "data"
                            )
                            {
                                rdr.ReadEndElement();
                            }
                            rdr.MoveToContent();
                            if
                            (
                                rdr.NodeType == XmlNodeType.EndElement &&
                                rdr.LocalName == "property"
                            )
                            {
                                rdr.ReadEndElement();
                                break;
                            }
                        }
                    }
                }
            }
            else
            {
                rdr.ReadStartElement();
            }

            return retVal;
        }

        #endregion

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="AttributeInstance"/> class.
        /// </summary>
        public AttributeInstance()
            : base()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="AttributeInstance"/> class.
        /// </summary>
        /// <param name="id">The ID number of this attribute.</param>
        /// <param name="valu">The value to be put into this new AttributeInstance.</param>
        public AttributeInstance(ClassAttr id, Object valu)
            : base()
        {
            this.id = id;
            val = valu;
        }

        #endregion

        #region Equality overloads

        /// <summary>
        /// Returns whether the passed instance is equivalent to this instance.
        /// </summary>
        /// <param name="obj">The object to compare this AttributeInstance to.</param>
        /// <returns>True if the passed AttributeInstance is equivalent to this one.</returns>
        public override bool Equals(Object obj)
        {
            if (obj == null)
            {
                return false;
            }
            if (this.GetType() != obj.GetType())
            {
                return false;
            }

            AttributeInstance inst = ((AttributeInstance) (obj));
            // Only the id and the value take part in equality. Priority and UniqueProp are
            // ignored, and GetHashCode ignores them as well.
            if (!this.id.Equals (inst.id))
            {
                return false;
            }
            if (this.Value == null)
            {
                if (inst.Value != null)
                {
                    return false;
                }
            }
            else
            {
                if (!this.Value.Equals(inst.Value))
                {
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Determines whether the specified <see cref="AttributeInstance"/>
        /// instances are considered equal.
        /// </summary>
        /// <param name="ref1">The first <see cref="AttributeInstance"/> to compare.</param>
        /// <param name="ref2">The second <see cref="AttributeInstance"/> to compare.</param>
        /// <returns>
        /// true if the specified <see cref="AttributeInstance"/> instances
        /// are considered equal; otherwise, false.
        /// </returns>
        public static bool operator == (AttributeInstance ref1, AttributeInstance ref2)
        {
            // The casts to object make these null checks compare references instead of calling
            // this operator again.
            if ((object) ref1 == null)
            {
                if ((object) ref2 == null)
                {
                    return true;
                }
                return false;
            }
            if ((object) ref2 == null)
            {
                return false;
            }
            return ref1.Equals (ref2);
        }

        /// <summary>
        /// Determines whether the specified <see cref="AttributeInstance"/> instances are not considered equal.
        /// </summary>
        /// <param name="ref1">The first <see cref="AttributeInstance"/> to compare.</param>
        /// <param name="ref2">The second <see cref="AttributeInstance"/> to compare.</param>
        /// <returns>
        /// true if the specified <see cref="AttributeInstance"/> instances are not considered equal ; otherwise, false.
        /// </returns>
        public static bool operator != (AttributeInstance ref1, AttributeInstance ref2)
        {
            return !(ref1 == ref2);
        }

        #endregion

        /// <summary>
        /// Returns a hash code for this instance.
        /// </summary>
        public override int GetHashCode()
        {
            // The hash is taken over the id followed by the value's hash as text. For example, id
            // 12 with a value hash of 345 hashes the string "12345". Equal instances give the same
            // string only while the value type's GetHashCode agrees with its Equals.
            StringBuilder hashBuilder = new StringBuilder().Append(this.IdNumber);
            if (this.Value != null)
            {
                hashBuilder.Append(this.Value.GetHashCode());
            }
            return hashBuilder.ToString().GetHashCode();
        }
    }
}
