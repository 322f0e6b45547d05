/*
 * Holds a navigation reply whose single Item is either a node tree or an error, chosen by element
 * name. The read-only properties cast Item, so RootNode is null when an error came back and Status
 * is zero when none did.
 */
using SolreTra.GarvevexIII.Constants;
using System.Xml.Serialization;

namespace SolreTra.GarvevexIII.CoreXmlDatatypes
{
    /// <remarks/>
    [XmlTypeAttribute(Namespace = "http://solretra.com/GarvevexIII/2002/3/Core")]
    [XmlRootAttribute(Namespace = "http://solretra.com/GarvevexIII/2002/3/Core", IsNullable = false)]
    public class navView
    {
        /// <remarks/>
        [XmlElement("node", typeof(node))]
        [XmlElement("error", typeof(error))]
        public object Item;

        [XmlIgnore]
        public bool HasError
        {
            get { return Error != null; }
        }

        [XmlIgnore]
        public error Error
        {
            get { return Item as error; }
        }

        [XmlIgnore]
        public node RootNode
        {
            get { return Item as node; }
        }

        [XmlIgnore]
        public Status Status
        {
            get { return HasError == false ? 0 : Error.Status; }
        }
    }
}
