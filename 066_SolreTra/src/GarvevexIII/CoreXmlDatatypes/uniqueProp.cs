/*
 * Declares XML shapes for property constraints: a numeric range with optional limits, struct
 * element, listof and bits descriptions, and a float value tied to a property id. uniqueProp
 * appears inside the struct and listof shapes, so these descriptions can nest.
 */
using System;
using System.ComponentModel;
using System.Xml.Serialization;

namespace SolreTra.GarvevexIII.CoreXmlDatatypes
{
    /// <remarks/>
    [Serializable()]
    [XmlTypeAttribute(Namespace = "http://solretra.com/GarvevexIII/2002/3/Core")]
    public class uniquePropNumericPropRange
    {
        [XmlAttributeAttribute(DataType = "double")]
        public double lowLimit;

        /// <summary>
        /// This follows the serializer's Specified pattern: lowLimit is written only when this is
        /// true, and reading sets it when the attribute is present, since a double cannot be null.
        /// </summary>
        [XmlIgnoreAttribute()]
        public bool lowLimitSpecified;

        [XmlAttributeAttribute(DataType = "double")]
        public double highLimit;

        /// <summary>
        /// The same pattern applies to highLimit, so a range can carry either limit, both or
        /// neither.
        /// </summary>
        [XmlIgnoreAttribute()]
        public bool highLimitSpecified;

        [XmlAttributeAttribute(DataType = "integer")]
        public string lowLimitPropId;

        [XmlAttributeAttribute(DataType = "integer")]
        public string highLimitPropId;

        /// <summary>
        /// An absent attribute reads as true, and true is left out when writing.
        /// </summary>
        [XmlAttributeAttribute()]
        [DefaultValueAttribute(true)]
        public bool zeroAllowed = true;
    }

    /// <remarks/>
    [XmlTypeAttribute(Namespace = "http://solretra.com/GarvevexIII/2002/3/Core")]
    public class uniquePropStructPropStructElementProp
    {

        public uniqueProp uniqueProp;

        [XmlAttributeAttribute()]
        public uniquePropArrayPropType type;

        /// <summary>
        /// Tells the serializer whether type was present, in the same way as the range limits.
        /// </summary>
        [XmlIgnoreAttribute()]
        public bool typeSpecified;

        [XmlAttributeAttribute(DataType = "integer")]
        public string id;

        [XmlAttributeAttribute()]
        public string name;
    }

    /// <remarks/>
    [XmlTypeAttribute(Namespace = "http://solretra.com/GarvevexIII/2002/3/Core")]
    public class uniquePropStructProp
    {
        /// <remarks/>
        [XmlElementAttribute("structElementProp")]
        public uniquePropStructPropStructElementProp[] structElementProp;
    }

    /// <remarks/>
    [XmlTypeAttribute(Namespace = "http://solretra.com/GarvevexIII/2002/3/Core")]
    public class uniquePropListofProp
    {

        public uniqueProp uniqueProp;

        /// <remarks/>
        [XmlAttributeAttribute()]
        public uniquePropArrayPropType type;

        /// <remarks/>
        [XmlIgnoreAttribute()]
        public bool typeSpecified;

        /// <remarks/>
        [XmlAttributeAttribute(DataType = "integer")]
        public string limit;
    }

    /// <remarks/>
    [XmlTypeAttribute(Namespace = "http://solretra.com/GarvevexIII/2002/3/Core")]
    public class uniquePropBitsProp
    {

        public dictionary dictionary;

        /// <remarks/>
        [XmlAttributeAttribute(DataType = "nonNegativeInteger")]
        public string size;

        /// <remarks/>
        [XmlAttributeAttribute(DataType = "integer")]
        public string setPropId;

        /// <remarks/>
        [XmlAttributeAttribute(DataType = "integer")]
        public string set;
    }

    /// <remarks/>
    [Serializable()]
    [XmlTypeAttribute(Namespace = "http://solretra.com/GarvevexIII/2002/3/Core")]
    public class uniquePropNumericPropCov
    {
        [XmlAttributeAttribute(DataType = "integer")]
        public string propId;

        /// <summary>
        /// The element's text is parsed as a float and written back as text.
        /// </summary>
        [XmlTextAttribute()]
        public float Value;
    }
}
