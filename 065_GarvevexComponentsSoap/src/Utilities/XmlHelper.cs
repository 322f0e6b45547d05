using System.Xml.Linq;

namespace Garvevex.Components.Soap.Utilities
{
    /// <summary>
    /// Represents a helper to deal with XML.
    /// </summary>
    public static class XmlHelper
    {
        /// <summary>
        /// Tries to parse a string with the XML format.
        /// </summary>
        /// <param name="value">The value to parse.</param>
        /// <param name="document">The parsed value, if it was parsed successfully.</param>
        /// <returns><c>True</c> if the value was parsed, otherwise, <c>false</c>.</returns>
        public static bool TryParseXml(string value, out XDocument? document)
        {
            // Any parse failure, including a null input, is swallowed and reported as false with a
            // null document.
            try
            {
                document = XDocument.Parse(value);

                return true;
            }
            catch { }

            document = null;

            return false;
        }

        /// <summary>
        /// Tries to parse a string with the XML format.
        /// </summary>
        /// <param name="value">The value to parse.</param>
        /// <param name="element">The parsed value, if it was parsed successfully.</param>
        /// <returns><c>True</c> if the value was parsed, otherwise, <c>false</c>.</returns>
        public static bool TryParseXml(string value, out XElement? element)
        {
            // Same contract as the XDocument overload, but the input must have a single root
            // element.
            try
            {
                element = XElement.Parse(value);

                return true;
            }
            catch { }

            element = null;

            return false;
        }
    }
}
