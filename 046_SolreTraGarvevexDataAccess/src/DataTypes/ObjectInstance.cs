using System;
using System.Text;
using System.Xml;
using System.Collections.Generic;
using SolreTra.GarvevexIII.Constants;
using SolreTra.Garvevex.DataAccess.DataSourceAddressResolution;

namespace SolreTra.Garvevex.DataAccess.DataTypes
{
#pragma warning disable CS1591
    /// <summary>
    /// This class represents an instance of a particular ClassId.
    /// </summary>
    [Serializable()]
    [GarvevexSerializableValue("object")]
    public class ObjectInstance : CustomSerializableObject
    {
        /// <summary>
        /// Default shallow constructor for an ObjectInstance.
        /// </summary>
        public ObjectInstance()
        {
                
        }

        /// <summary>
        /// Shallow constructor for an ObjectInstance.
        /// </summary>
        /// <param name="dataRef">Reference string representing a particular ObjectInstance</param>
        internal ObjectInstance(String dataRef)
        {
            this.ReferenceString = dataRef;
        }

        /// <summary>
        /// Shallow constructor for an ObjectInstance.
        /// </summary>
        /// <param name="attributes">List of AttributeInstances</param>
        internal ObjectInstance(AttributeInstance[] attributes)
        {
            // No reference is set, so Serialize writes no ref attribute.
            this.attrs = attributes;
        }

        /// <summary>
        /// Constructor for an ObjectInstance.
        /// </summary>
        /// <param name="dataRef">Reference string representing a particular ObjectInstance</param>
        /// <param name="attributes">List of AttributeInstances</param>
        public ObjectInstance(String dataRef, params AttributeInstance[] attributes)
        {
            ReferenceString = dataRef;
            this.attrs = attributes;
        }

        /// <summary>
        /// Constructor for an ObjectInstance.
        /// </summary>
        /// <param name="dataRef">Reference representing a particular ObjectInstance</param>
        /// <param name="attributes">List of AttributeInstances</param>
        internal ObjectInstance(DataReference dataRef, params AttributeInstance[] attributes)
        {
            Reference = dataRef;
            this.attrs = attributes;
        }

        /// <summary>
        /// Constructor for an ObjectInstance.
        /// </summary>
        /// <param name="dataRef">Reference string representing a particular ObjectInstance</param>
        /// <param name="classid">Class id the ObjectInstance represents</param>
        /// <param name="classVersion">Class version, if known</param>
        /// <param name="attributes">List of AttributeInstances</param>
        public ObjectInstance(String dataRef, ushort classid, string classVersion, params AttributeInstance[] attributes)
        {
            ReferenceString = dataRef;
            this.attrs = attributes;
            this.Classid = classid;
            this.ClassVersion = classVersion;
        }

        /// <summary>
        /// Classid and class version stay unset here, so neither is serialized.
        /// </summary>
        public ObjectInstance(string dataRef, string parentRef, ushort parentClassId, params AttributeInstance[] attributes)
        {
            ReferenceString = dataRef;
            this.attrs = attributes;
            this.ParentRef = parentRef;
            this.ParentClassId = parentClassId;
        }

        public ObjectInstance(string dataRef, ushort classid, string classVersion, string parentRef, ushort parentClassId, 
            params AttributeInstance[] attributes)
        {
            ReferenceString = dataRef;
            this.attrs = attributes;
            this.Classid = classid;
            this.ClassVersion = classVersion;
            this.ParentRef = parentRef;
            this.ParentClassId = parentClassId;
        }

        /// <summary>
        /// The has-flags record which values were explicitly set, so Serialize writes only those
        /// XML attributes. Setting a property to null still sets its flag.
        /// </summary>
        private bool hasRef;

        private String reference;

        private AttributeInstance[] attrs;

        /// <summary>
        /// Until Classid is set, this stays 1023 and hasClassid stays false. Serialize then omits
        /// classid, but Equals, GetHashCode and IsElement still use 1023.
        /// </summary>
        ushort classid = 1023;

        private bool hasClassid;

        /// <summary>
        /// the class version, if known
        /// </summary>
        private String classVersion;

        private bool hasClassVersion;

        private bool hasParentRef;

        private bool hasParentClassId;

        private String parentRef;

        private ushort parentClassId;

        /// <summary>
        /// Has no has-flag and is never serialized, compared or hashed.
        /// </summary>
        private ushort attrIdAttr;

        /// <summary>
        /// Returns the ReferenceString property of this ObjectInstance
        /// </summary>
        public String ReferenceString
        {
            get
            {
                return this.reference;
            }
            set
            {
                this.reference = value;
                this.hasRef = true;
            }
        }

        /// <summary>
        /// Returns the DataReference for the property of this ObjectInstance
        /// </summary>
        public DataReference Reference
        {
            get
            {
                // Parses the stored text on every call. Returns null if no reference was set, or
                // if it was set to null.
                if (this.hasRef && this.reference != null)
                    return DataReference.Parse(this.reference);
                else
                    return null;
            }
            set
            {
                // Stores the text form, so the reference round-trips through ToString and
                // DataReference.Parse.
                this.reference = value.ToString();
                this.hasRef = true;
            }
        }

        /// <summary>
        /// Returns the class id the ObjectInstance represents
        /// </summary>
        public ushort Classid
        {
            get 
            {
                return this.classid;
            }
            set
            {
                this.classid = value;
                this.hasClassid = true;
            }
        }

        public String ClassVersion
        {
            get
            {
                // Reports null until a version has been assigned. Deserialize sets the flag only
                // when the classVersion attribute is present.
                if (!this.hasClassVersion)
                    return null;

                return this.classVersion;
            }
            set
            {
                this.classVersion = value;
                this.hasClassVersion = true;
            }
        }

        public String ParentRef
        {
            get
            {
                return this.parentRef;
            }
            set
            {
                this.parentRef = value;
                this.hasParentRef = true;
            }
        }

        public ushort ParentClassId
        {
            get
            {
                return this.parentClassId;
            }
            set
            {
                this.parentClassId = value;
                this.hasParentClassId = true;
            }
        }

        public ushort AttrIdAttr
        {
            get 
            { 
                return this.attrIdAttr; 
            }
            set 
            { 
                this.attrIdAttr = value; 
            }
        }

        /// <summary>
        /// Returns the List of AttributeInstances which make up this ObjectInstance
        /// </summary>
        public AttributeInstance[] Attributes
        {
            get
            {
                return this.attrs;
            }
            set
            {
                this.attrs = value;
            }
        }

        /// <summary>
        /// Returns true if this object IS one of the enumeration element types, which are special in that the reference is a series of alphabetic characters.
        /// </summary>
        public bool IsElement
        {
            get
            {
                // A classid that was never set is checked as 1023.
                ClassId id = (ClassId)this.classid;
                return id == ClassId.OBJ_ENUM_STATE_TEXT_ELEMENT || id == ClassId.OBJ_ENUM_STATE_TEXT_NAME_ELEMENT 
                    || id == ClassId.OBJ_ENUM_STATE_TEXT_NAME_COLUMN_ELEMENT || id == ClassId.OBJ_ENUM_STATE_TEXT_COLUMN_ELEMENT
                    || id == ClassId.OBJ_BIT_ENUM_STATE_TEXT_ELEMENT || id == ClassId.OBJ_BIT_ENUM_STATE_TEXT_COLUMN_ELEMENT;
            }
        }

        /// <summary>
        /// Returns true if this object is an enum state text element or bit text element.
        /// </summary>
        public bool IsEnumElement
        {
            get
            {
                return this.classid == (ushort)ClassId.OBJ_ENUM_STATE_TEXT_ELEMENT
                    || this.classid == (ushort)ClassId.OBJ_BIT_ENUM_STATE_TEXT_ELEMENT;
            }
        }

        /// <summary>
        /// Checks this ObjectInstance to see if it equals the incoming parameter.
        /// </summary>
        /// <param name="obj">Object to check equality against</param>
        /// <returns>True if this ObjectInstance equals the incoming parameter</returns>
        public override bool Equals(object obj)
        {
            bool equals = false;

            if (obj == null)
                return equals;

            // An exact type match is required, so an instance of a subclass is never equal to a
            // base ObjectInstance.
            if (this.GetType() != obj.GetType())
              return equals;

            ObjectInstance temp = (ObjectInstance)obj;

            if (this.classid != temp.classid)
                return equals;

            // A null version equals only a null version. String.CompareTo(null) returns a positive
            // value, so a non-null version never matches a null one.
            if (this.classVersion == null)
            {
                if (null != temp.classVersion)
                    return false;
            }
            else if (!this.classVersion.CompareTo(temp.classVersion).Equals(0))
                return false;

            // Parent ref, parent class id, AttrIdAttr and the has-flags are not compared, so two
            // objects that differ only in those are equal.
            if (!string.Equals(this.reference, temp.reference))
                return equals;

            // Attributes must match one by one in the same order. A null list equals only another
            // null list.
            if (this.attrs == null)
            {
                if (temp.Attributes != null)
                    return equals;
            }
            else if (temp.attrs == null || this.attrs.Length != temp.attrs.Length)
                return equals;
            else
                for (int i = 0; i < this.attrs.Length; i++)
                    if (!this.attrs[i].Equals(temp.attrs[i]))
                        return equals;

            return true;
        }

        /// <summary>
        /// Checks the equality of two ObjectInstances.
        /// </summary>
        /// <param name="ref1">ObjectInstance 1</param>
        /// <param name="ref2">ObjectInstance 2</param>
        /// <returns>True if the ObjectInstances equal each other</returns>
        public static bool operator ==(ObjectInstance ref1, ObjectInstance ref2)
        {
            // Both operands are cast to object so these null checks use reference comparison;
            // comparing them as ObjectInstance would call this operator again and never return.
            if ((System.Object)ref1 == null && (System.Object)ref2 == null)
                return true;

            if ((System.Object)ref1 == null || (System.Object)ref2 == null)
                return false;

            return ref1.Equals(ref2);
        }

        /// <summary>
        /// Checks the inequality of two ObjectInstances.
        /// </summary>
        /// <param name="ref1">ObjectInstance 1</param>
        /// <param name="ref2">ObjectInstance 2</param>
        /// <returns>True if the ObjectInstances do not equal each other</returns>
        public static bool operator !=(ObjectInstance ref1, ObjectInstance ref2)
        {
            return !(ref1 == ref2);
        }

        /// <summary>
        /// Generates a hash code for the object.
        /// </summary>
        /// <returns>Integer hash code</returns>
        public override int GetHashCode()
        {
            // The hash is built from the same fields Equals compares, joined with no separator.
            // For example, ref "A", classid 5 and version "2" give "A52". A null ReferenceString
            // adds nothing. Equal attributes must produce equal ToString text, or equal objects
            // will hash differently.
            StringBuilder strBldr = new StringBuilder(this.ReferenceString);
            strBldr.Append(this.classid.ToString());
            strBldr.Append(this.classVersion);

            if (this.attrs != null)
                foreach (AttributeInstance attr in this.attrs)
                    strBldr.Append(attr.ToString());

            return strBldr.ToString().GetHashCode();
        }

        /// <summary>
        /// Serializes itself via an XmlWriter
        /// </summary>
        /// <param name="wrtr">XML writer object to perform the serialization</param>
        public override void Serialize(XmlWriter wrtr)
        {
            try
            {
                wrtr.WriteRaw("");
                wrtr.WriteStartElement("object");

                // Values that were never set are left out of the XML and come back as defaults
                // after deserializing.
                if (this.hasRef)
                    wrtr.WriteAttributeString("ref", this.ReferenceString);
                if (this.hasClassid)
                    wrtr.WriteAttributeString("classid", this.classid.ToString());
                if (this.hasClassVersion)
                    wrtr.WriteAttributeString("classVersion", this.classVersion);

                if (this.hasParentRef)
                    wrtr.WriteAttributeString("parentRef", this.ParentRef);

                if (this.hasParentClassId)
                    wrtr.WriteAttributeString("parentClassId", this.ParentClassId.ToString());

                if (this.attrs != null)
                    foreach (AttributeInstance attr in this.attrs)
                        attr.Serialize(wrtr);

                wrtr.WriteEndElement();
            }
            finally
            {
                // Flushes even when an attribute's Serialize throws. The writer may then hold an
                // unclosed <object> element.
                wrtr.Flush();
            }
        }

        /// <summary>
        /// Deserializes itself given an XML string representing ObjectInstance values
        /// </summary>
        /// <param name="xmlRepresentation">XML string to deserialize from</param>
        /// <returns>ObjectInstance built from deserialization of the passed in string</returns>
        public static ObjectInstance Deserialize(String xmlRepresentation)
        {
            return ObjectInstance.Deserialize(InitDeserialize(xmlRepresentation));
        }

        /// <summary>
        /// Deserializes itself via an XmlReader
        /// </summary>
        /// <param name="rdr">XmlReader to use as the deserialization mechanism</param>
        /// <returns>ObjectInstance built from the deserialization of the passed in reader</returns>
        public static ObjectInstance Deserialize(XmlReader rdr)
        {
            ObjectInstance newObjInst;

            bool isStartElem;
            try
            {
                // IsStartElement moves to content first, skipping whitespace and the declaration.
                // Malformed XML is rethrown wrapped in a clearer message.
                isStartElem = rdr.IsStartElement("object");
            }
            catch (XmlException xmlEx)
            {
                throw new XmlException("This is not valid ObjectInstance XML.", xmlEx);
            }

            // An <error> reply is not rejected. It becomes an object with no ref and the default
            // classid, holding one attribute with id 0xFFFF whose value is the deserialized error
            // content.
            if (!isStartElem)
                if (rdr.IsStartElement("error"))
                {
                    newObjInst = new ObjectInstance();
                    newObjInst.attrs = new AttributeInstance[1];
                    newObjInst.attrs[0] = new AttributeInstance((ClassAttr)0xFFFF, null);
                    newObjInst.attrs[0].Value = CustomSerializableObject.DeserializeGarvevexValue(rdr);
                    return newObjInst;
                }
                else
                    throw new XmlException("The root element of the XML string passed to this method is expected to be <object>", null);

            // All XML attributes are read while the reader is still on the <object> start tag,
            // because GetAttribute only works on the current element.
            newObjInst = new ObjectInstance();

            string value;
            // the "ref" attribute is optional

            value = rdr.GetAttribute("ref");
            if (value != null)
            {
                newObjInst.ReferenceString = value;
                newObjInst.hasRef = true;
            }

            value = rdr.GetAttribute("classid");

            if (value != null)
            {
                // Throws if classid is not a number or is above 65535. The same applies to
                // parentClassId below.
                newObjInst.classid = ushort.Parse(value);
                newObjInst.hasClassid = true;
            }

            newObjInst.classVersion = rdr.GetAttribute("classVersion");

            if (newObjInst.classVersion != null)
                newObjInst.hasClassVersion = true;

            value = rdr.GetAttribute("parentRef");
            if (value != null)
            {
                newObjInst.ParentRef = value;
                newObjInst.hasParentRef = true;
            }

            value = rdr.GetAttribute("parentClassId");

            if (value != null)
            {
                newObjInst.parentClassId = ushort.Parse(value);
                newObjInst.hasParentClassId = true;
            }

            // An empty <object/> leaves attrs null, not an empty array. A non-empty element always
            // yields an array, even if it has no properties.
            if (!rdr.IsEmptyElement)
            {
                List<AttributeInstance> attrList = new List<AttributeInstance>();
                int objDepth = rdr.Depth;

                // Skips the start tag and any content before the first <property>. The consecutive
                // <property> elements are then read as one block, and the loop stops at the first
                // node that is not one.
                while (rdr.Read() && !(rdr.MoveToContent() == XmlNodeType.EndElement && rdr.Depth == objDepth))
                    if (rdr.IsStartElement("property"))
                    {
                        while (rdr.IsStartElement("property"))
                        {
                            attrList.Add(AttributeInstance.Deserialize((rdr)));
                            // Moves past whitespace so the next IsStartElement check sees the
                            // following element.
                            rdr.MoveToContent();
                        }

                        break;
                    }

                // The reader must now be on </object>. Any other node here throws an XmlException.
                rdr.ReadEndElement();

                newObjInst.attrs = attrList.ToArray();
            }
            else
                rdr.ReadStartElement();

            return newObjInst;
        }

        /// <summary>
        /// appends the given newAttrs the list of Attributes held in this ObjectInstance
        /// </summary>
        /// <param name="newAttrs">attributes to append</param>
        public void AppendAttributes(params AttributeInstance[] newAttrs)
        {
            AttributeInstance[] combArr;

            // Attributes must not be null. An instance created without attributes throws here. For
            // example, 2 existing attributes plus 3 new ones give a new array of 5 in that order.
            combArr = new AttributeInstance[this.Attributes.Length + newAttrs.Length];
            int i = 0;

            foreach (AttributeInstance setAttr in this.Attributes)
                combArr[i++] = setAttr;

            foreach (AttributeInstance newAttr in newAttrs)
                combArr[i++] = newAttr;

            // A new array replaces the old one rather than changing it, so anyone still holding
            // the old array does not see the new attributes.
            this.Attributes = combArr;
        }
    }
#pragma warning restore CS1591
}
