#region Using Directives

using System;
using System.Text;
using System.Xml;

#endregion

namespace SolreTra.Garvevex.DataAccess.DataTypes
{
    /// <summary>
    /// Represents a value that is sent with a command to a Garvevex Network.
    /// </summary>
    [Serializable]
    public class CommandParameter : CustomSerializableObject
    {
        #region Private fields

        /// <summary>
        /// hasId records whether the id was given at all, so an id of 0 can still be told apart
        /// from no id.
        /// </summary>
        private bool hasId;
        private ushort id;
        private object val;

        #endregion

        #region Public fields
        /// <summary>
        /// Gets a value indicating whether [has id number].
        /// </summary>
        /// <value><c>true</c> if [has id number]; otherwise, <c>false</c>.</value>
        public bool HasIdNumber
        {
            get
            {
                return this.hasId;
            }
        }

        /// <summary>
        /// Gets/Sets the ID number of this command parameter.
        /// </summary>
        public ushort IdNumber
        {
            get
            {
                return this.id;
            }
            // Setting the id always marks it as present. Only the constructors and Deserialize
            // clear that flag.
            set
            {
                this.id = value;
                this.hasId = true;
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
                return this.val;
            }
            set
            {
                this.val = value;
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
                wrtr.WriteRaw(this.AssemblyInfo);
                wrtr.WriteStartElement("parameter");
                // The id attribute is written only when an id is present, so Deserialize can
                // restore hasId from whether the attribute exists.
                if (this.hasId)
                {
                    wrtr.WriteAttributeString("id", this.IdNumber.ToString());
                }

                wrtr.WriteStartElement("data");
                SerializeGarvevexValue(this.val, wrtr);
                wrtr.WriteEndElement();
                wrtr.WriteEndElement();
            }
            finally
            {
                wrtr.Flush();
            }
        }

        /// <summary>
        /// Create an CommandParameter object from string XML representation.
        /// </summary>
        /// <param name="xmlRepresentation">The XML string to deserialize.</param>
        /// <returns>The CommandParameter object from the string.</returns>
        public static CommandParameter Deserialize
            (
                String xmlRepresentation
            )
        {
            return Deserialize (InitDeserialize (xmlRepresentation));
        }

        /// <summary>
        /// Builds an CommandParameter from an XML object
        /// </summary>
        /// <param name="rdr">The XML reader containing the string to
        /// deserialize.</param>
        /// <returns>The CommandParameter object from the XML object.</returns>
        /// <exception cref="System.Xml.XmlException">
        /// Thrown when the XML given isn't correct for this
        /// object or is missing from a required element.
        /// </exception>
        public static CommandParameter Deserialize(XmlReader rdr)
        {
            CommandParameter retVal;
            string tempString;
            bool isParameter;
            try
            {
                isParameter = rdr.IsStartElement("parameter");
            }
            catch (XmlException xmle)
            {
                throw new XmlException("This is not valid CommandParameter XML.", xmle);
            }
            if (!isParameter)
            {
                throw new XmlException("The root element of the XML string passed to this method is expected to be " + "<parameter>");
            }
            // This constructor sets hasId, and the check on the id attribute below then overrides
            // it.
            retVal = new CommandParameter(0,null);
            // This puts the reader on the parameter element before its attributes are read.
            rdr.MoveToContent();
            tempString = rdr.GetAttribute("id");
            if (tempString != null)
            {
                // A non-numeric id, or one above 65535, throws FormatException or
                // OverflowException here rather than XmlException.
                retVal.IdNumber = UInt16.Parse (tempString);
                retVal.hasId = true;
            }
            else
            {
                retVal.hasId = false;
            }

            // For an empty parameter element the reader is not advanced and Value stays null.
            if (!rdr.IsEmptyElement)
            {
                int parameterDepth = rdr.Depth;
                while (rdr.Read())
                {
                    // The parameter's own end tag, reached without a value, ends an element such
                    // as <parameter id="1"></parameter>; Value stays null.
                    if (rdr.MoveToContent() == XmlNodeType.EndElement && rdr.Depth == parameterDepth)
                    {
                        rdr.ReadEndElement();
                        break;
                    }
                    if (rdr.IsStartElement())
                    {
                        // The data wrapper is skipped. The first other start element is taken as
                        // the value.
                        if (rdr.LocalName != "data")
                        {
                            retVal.Value = DeserializeGarvevexValue(rdr);
                            rdr.MoveToContent();
                            if
                            (
                                rdr.NodeType == XmlNodeType.EndElement &&
                                rdr.LocalName == "data"
                            )
                            {
                                rdr.ReadEndElement();
                                rdr.MoveToContent();
                                if
                                (
                                    rdr.NodeType == XmlNodeType.EndElement &&
                                    rdr.LocalName == "parameter"
                                )
                                {
                                    rdr.ReadEndElement();
                                    break;
                                }
                                break;
                            }
                        }
                    }
                }
            }

            return retVal;
        }

        #endregion
        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="CommandParameter"/> class.
        /// </summary>
        public CommandParameter()
            : base()
        {
            this.hasId = false;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="CommandParameter"/> class.
        /// </summary>
        /// <param name="id">The id.</param>
        /// <param name="valu">The valu.</param>
        internal CommandParameter(UInt16 id, Object valu)
            : base()
        {
            this.id = id;
            this.hasId = true;
            this.val = valu;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="CommandParameter"/> class.
        /// </summary>
        /// <param name="valu">The valu.</param>
        internal CommandParameter(Object valu)
            : base()
        {
            this.hasId = false;
            this.val = valu;
        }

        #endregion

        #region Equality overloads

        /// <summary>
        /// Returns whether the passed param is equivalent to this param.
        /// </summary>
        /// <param name="obj">The object to compare this CommandParameter to.
        /// </param>
        /// <returns>True if the passed CommandParameter is equivalent
        /// to this one.</returns>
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

            CommandParameter inst = ((CommandParameter)(obj));
            // The presence flag and the id number must both match. A parameter with an id never
            // equals one without an id.
            if (!this.hasId.Equals(inst.hasId))
            {
                return false;
            }
            if (!this.id.Equals(inst.id))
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
        /// Determines whether the specified <see cref="CommandParameter"/>
        /// instances are considered equal.
        /// </summary>
        /// <param name="ref1">The first <see cref="CommandParameter"/>
        /// to compare.</param>
        /// <param name="ref2">The second <see cref="CommandParameter"/>
        /// to compare.</param>
        /// <returns>
        /// true if the specified <see cref="CommandParameter"/> instances
        /// are considered equal; otherwise, false.
        /// </returns>
        public static bool operator == (CommandParameter ref1,
                                         CommandParameter ref2)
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
        /// Determines whether the specified <see cref="CommandParameter"/> instances are not considered equal.
        /// </summary>
        /// <param name="ref1">The first <see cref="CommandParameter"/> to compare.</param>
        /// <param name="ref2">The second <see cref="CommandParameter"/> to compare.</param>
        /// <returns>
        /// true if the specified <see cref="CommandParameter"/> instances are not considered equal ; otherwise, false.
        /// </returns>
        public static bool operator != (CommandParameter ref1, CommandParameter ref2)
        {
            return !(ref1 == ref2);
        }

        #endregion

        /// <summary>
        /// Returns a hash code for this instance.
        /// </summary>
        public override int GetHashCode()
        {
            // IdNumber is hashed whether or not an id is present. This agrees with Equals, which
            // also compares the number. For example, id 3 with a value hash of 77 hashes the
            // string "377".
            StringBuilder hashBuilder = new StringBuilder().Append (this.IdNumber);

            if (this.Value != null)
            {
                hashBuilder.Append(this.Value.GetHashCode());
            }

            return hashBuilder.ToString().GetHashCode();
        }
    }
}
