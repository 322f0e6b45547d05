using System.Xml.Serialization;

namespace SolreTra.Garvevex.Graphics
{
    /// <summary>
    /// Holds the XML-serialized key of a graphic resource.
    /// </summary>
    public sealed class GraphicsResourceKey
    {
        /// <summary>
        /// This field contains a string used to uniquely identify a resource item.
        /// </summary>
        [XmlElement("graphic_resource_item_reference")]
        public string GraphicResourceItemReference { get; set; }

        /// <summary>
        /// This field contains the user name for the on resource item.
        /// This will be used for when we need to change default resource item. 
        /// </summary>
        [XmlElement("graphic_resource_user_name")]
        public string GraphicResourceUserName { get; set; }

        /// <summary>
        /// Needs a parameterless constructor so that XmlSerializer can create instances.
        /// </summary>
        public GraphicsResourceKey()
        { }

        /// <summary>
        /// Stores both strings without checking them, and null values are allowed.
        /// </summary>
        public GraphicsResourceKey(string graphicResourceItemReference, string graphicResourceUserName)
        {
            GraphicResourceItemReference = graphicResourceItemReference;
            GraphicResourceUserName = graphicResourceUserName;
        }
    }
}
