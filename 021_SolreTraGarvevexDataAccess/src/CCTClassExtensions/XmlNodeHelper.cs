/*
 * GetAttributeValue returns null if the node, its attributes or the named attribute is absent;
 * RemoveSelf detaches only when a parent exists.
 */
using System.Xml;

namespace SolreTra.Garvevex.DataAccess.CCTClassExtensions
{
	public static class XmlNodeHelper
	{
		public static string GetAttributeValue(this XmlNode node, string attributeName)
		{
			return node != null && node.Attributes != null && node.Attributes[attributeName] != null
				? node.Attributes[attributeName].Value
				: null;
		}

		public static void RemoveSelf(this XmlNode node)
		{
			if (node.ParentNode != null)
			{
				node.ParentNode.RemoveChild(node);
			}
		}
	}
}
