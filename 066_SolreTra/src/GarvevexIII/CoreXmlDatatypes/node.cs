/*
 * Represents one node of a navigation tree read from or written to XML. Its attributes describe
 * the item, and ChildNodes holds the children recursively. Members marked DefaultValue are left
 * out of the output when they hold that value. MajorVersion and MinorVersion split classVersion on
 * the dot, but only while classVersionSpecified is true, which the seven-argument constructor
 * sets.
 */
using System;
using System.ComponentModel;
using System.Xml.Serialization;

namespace SolreTra.GarvevexIII.CoreXmlDatatypes
{
    /// <remarks/>
    [XmlTypeAttribute(Namespace = "http://solretra.com/GarvevexIII/2002/3/Core")]
    [XmlRootAttribute(Namespace = "http://solretra.com/GarvevexIII/2002/3/Core", IsNullable = false)]
    public class node
    {
        private const Char Dot = '.';
        /// <remarks/>
        [XmlElementAttribute("node")]
        public node[] ChildNodes;

        /// <remarks/>
        [XmlAttributeAttribute()]
        public string label;

        /// <remarks/>
        [XmlAttributeAttribute()]
        public string reference;

        /// <remarks/>
        [XmlAttributeAttribute()]
        [DefaultValueAttribute(nodeType.@object)]
        public nodeType type;

        /// <remarks/>
        [XmlAttributeAttribute()]
        [DefaultValueAttribute(0)]
        public Int32 classid = 0;

        /// <remarks/>
        [XmlAttributeAttribute()]
        [DefaultValueAttribute(0)]
        public Int32 subClassId = 0;

        /// <remarks/>
        [XmlAttributeAttribute()]
        [DefaultValueAttribute(false)]
        public bool @ref = false;

        /// <remarks/>
        [XmlAttributeAttribute()]
        [DefaultValueAttribute(false)]
        public bool parent = false;

        /// <remarks/>
        [XmlAttributeAttribute()]
        public string itemName;

        /// <remarks/>
        [XmlAttributeAttribute()]
        public string classVersion;

        /// <remarks/>
        [XmlAttributeAttribute()]
        [DefaultValueAttribute((byte)0)]
        public byte status = 0;

        /// <remarks/>
        [XmlIgnoreAttribute()]
        public bool classVersionSpecified = false;

        /// <remarks/>
        [XmlAttributeAttribute()]
        [DefaultValueAttribute(false)]
        public bool validParent;

        /// <summary>
        /// XmlSerializer builds nodes through this parameterless constructor.
        /// </summary>
        public node()
        {
        }

        /// <summary>
        /// Only reference and label are set here. classVersionSpecified stays false, so both
        /// version properties return 0.
        /// </summary>
        public node(string reference, string label)
        {
            this.reference = reference;
            this.label = label;
        }

        /// <summary>
        /// Setting classVersionSpecified here is what lets the version properties parse
        /// classVersion.
        /// </summary>
        public node(string reference, string label, int classId, string classVersion, string itemName, bool parent, nodeType type)
        {
            this.reference = reference;
            this.label = label;
            classid = classId;
            this.classVersion = classVersion;
            this.itemName = itemName;
            this.parent = parent;
            this.type = type;
            classVersionSpecified = true;
        }

        public bool IsExtension
        {
            get { return type == nodeType.@extension; }
        }

        public uint MajorVersion
        {
            get
            {
                try
                {
                    if (classVersionSpecified)
                    {
                        // Takes the text before the first dot, so "3.1" gives 3. A null or
                        // non-numeric classVersion, a negative number, or one too large for uint
                        // throws, and the catch turns that into 0.
                        return UInt32.Parse(classVersion.Split(Dot)[0]);
                    }
                    return 0;
                }
                catch (Exception)
                {
                    return 0;
                }
            }
        }

        public uint MinorVersion
        {
            get
            {
                try
                {
                    if (classVersionSpecified)
                    {
                        // Takes the text after the first dot, so "3.1" gives 1. "3" has no second
                        // part, so the index throws and the catch returns 0.
                        return UInt32.Parse(classVersion.Split(Dot)[1]);
                    }

                    return 0;
                }
                catch (Exception)
                {
                    return 0;
                }
            }
        }
    }
}
