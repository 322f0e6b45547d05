/*
 * XML-serializable list of product versions; each entry carries a product id, a name and a version
 * number as attributes.
 */
using System;
using System.Xml.Serialization;

namespace SolreTra.GarvevexIII.CoreXmlDatatypes
{
    [XmlType()]
    [XmlRoot()]
    public class VersionList
    {
        public VersionList()
        {
        }

        public VersionList(VersionInfo[] versions)
        {
            this.versionList = versions;
        }

        /// <summary>
        /// Serialized as a versionList element whose items are named versionInfo, after the item
        /// type's XmlType.
        /// </summary>
        [XmlArray("versionList")]
        public VersionInfo[] versionList;
    }

    [XmlType("versionInfo")]
    public class VersionInfo
    {
        public VersionInfo()
        {
        }

        public VersionInfo(Constants.ProductId productId, String name, String number)
        {
            this.productId = productId;
            this.name = name;
            this.number = number;
        }

        [XmlAttribute]
        public Constants.ProductId productId;

        [XmlAttribute]
        public String name;

        [XmlAttribute]
        public String number;
    }
}
