/*
 * Builds namespaced XML elements, including a chain where each name nests inside the one before
 * it.
 */
using System.Xml;

namespace SolreTra.Garvevex.DataAccess.CCTClassExtensions
{
	public static class XmlDocumentHelper
	{
		/// <summary>The namespace of CAF (Garvevex core) XML.</summary>
		public const string DefaultNamespace = "http://solretra.com/GarvevexIII/2002/3/Core";

		public static XmlElement CreateXmlElement(XmlDocument doc, string name, string namespaceUri)
		{
			return doc.CreateElement(null, name, namespaceUri);
		}

		public static XmlElement CreateXmlElementChain(this XmlDocument doc, string lastValue, string namespaceUri, params string[] names)
		{
			XmlElement value = null;
			// Walks names backwards so the innermost element is built first: names A, B, C give A
			// containing B containing C, and only C gets lastValue as text. With no names it
			// returns null.
			for (int i = names.Length - 1; i >= 0; i--)
			{
				XmlElement curElement = CreateXmlElement(doc, names[i], namespaceUri);
				if (value != null)
				{
					curElement.AppendChild(value);
				}
				else if (lastValue != null)
				{
					curElement.InnerText = lastValue;
				}
				value = curElement;
			}
			return value;
		}
	}
}
