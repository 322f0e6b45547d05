using System.ComponentModel;
using System.Xml.Serialization;
using System.Xml;
using SolreTra.GarvevexIII.CoreXmlDatatypes;

namespace SolreTra.GarvevexIII.WebServices.Interfaces
{
    /// <summary>
    /// Defines the inptu for the ReadPropertyMultiple web service
    /// </summary>
    [XmlRoot(Namespace = "http://solretra.com/GarvevexIII/WebServices/Item/MonitoringAndCommanding",ElementName = "readRequest")]
    public class ReadPropertyInput
    {
        /// <summary>
        /// Whether or not to treat the item reference as a dictionary item or a full/aliased item reference
        /// </summary>
        [XmlAttribute]
        [DefaultValue(false)]
        public bool useDictionary;
        
        /// <summary>
        /// The items to read properties from
        /// </summary>
        [XmlArrayItem("item")]
        public ReadPropertyInfo[] items;

        /// <summary>
        /// XmlSerializer needs a public parameterless constructor to create this class when
        /// reading.
        /// </summary>
        public ReadPropertyInput()
        {
        }

        /// <summary>
        /// Passes false, which matches DefaultValue(false), so the useDictionary attribute is
        /// omitted.
        /// </summary>
        public ReadPropertyInput(ReadPropertyInfo[] items) : this(items,false)
        {
        }

        public ReadPropertyInput(ReadPropertyInfo[] items, bool useDictionary)
        {
            // The array reference is stored as is, not copied. Later changes by the caller show up
            // here.
            this.items = items;
            this.useDictionary = useDictionary;
        }
    }

    /// <summary>
    /// Structre holding the in info to read for each item being read
    /// </summary>
    public struct ReadPropertyInfo
    {
        /// <summary>
        /// The item reference for this structure
        /// </summary>
        [XmlAttribute]
        public string reference;

        /// <summary>
        /// The properties to read
        /// </summary>
        [XmlAttribute]
        public ushort[] propertyList;

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="reference">The full/aliased item reference</param>
        /// <param name="propertyList">The properties to read</param>
        public ReadPropertyInfo(string reference, ushort[] propertyList)
        {
            // The property list is one XML attribute holding space-separated numbers. Example:
            // {85, 77} is written as propertyList="85 77".
            this.reference = reference;
            this.propertyList = propertyList;
        }
    }
}
