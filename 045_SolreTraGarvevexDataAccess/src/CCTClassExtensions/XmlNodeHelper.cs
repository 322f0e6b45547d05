using System.Xml;

namespace SolreTra.Garvevex.DataAccess.CCTClassExtensions
{
    public static class XmlNodeHelper
    {
        // Retrieves the value of the specified attribute name from the specified XmlNode.
        public static string GetAttributeValue(XmlNode node, string attributeName)
        {
            if (node != null)
            {
                if (node.Attributes != null)
                {
                    if (node.Attributes[attributeName] != null)
                    {
                        return node.Attributes[attributeName].Value;
                    }
                }
            }

            return null;
        }

        // Removes the given XmlNode from its parent.
        public static void RemoveSelf(XmlNode node)
        {
            if (node.ParentNode != null)
            {
                node.ParentNode.RemoveChild(node);
            }
        }
    }
}
