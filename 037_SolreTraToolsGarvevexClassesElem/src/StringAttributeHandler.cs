using System.Linq;

namespace SolreTra.Tools.Garvevex.Classes.Elements
{
    /// <summary>
    ///     A helper for dealing with string attributes for class data elements.
    /// </summary>
    public class StringAttributeHandler
    {
        /// <summary>
        ///     Gets the string attribute of a class data element.
        /// </summary>
        /// <param name="name">
        ///     Is the name of the attribute to get.
        /// </param>
        /// <param name="parent">
        ///     Is the class data element with the attribute.
        /// </param>
        /// <returns>
        ///     Returns the value of the attribute or null if the attribute did not exist.
        /// </returns>
        public static string Get(string name, ClassDataElement parent)
        {
            // An absent attribute yields null rather than an exception.
            if (parent.Attributes.TryGetValue(name, out string value))
            {
                return value;
            }

            return null;
        }

        /// <summary>
        ///     Sets the string attribute of a class data element.
        /// </summary>
        /// <param name="name">
        ///     Is the name of the attribute to set.
        /// </param>
        /// <param name="parent">
        ///     Is the class data element with the attribute.
        /// </param>
        /// <param name="value">
        ///     Is the value to set the attribute to.
        /// </param>
        public static void Set(string name, ClassDataElement parent, string value)
        {
            // Null means "remove the attribute" rather than "store null", so a property set to
            // null disappears from the node on output.
            if (value == null)
            {
                if (parent.Attributes.Keys.Contains(name))
                {
                    parent.Attributes.Keys.Remove(name);
                }

                return;
            }
            
            // The indexer either adds the attribute or overwrites an existing value.
            parent.Attributes[name] = value;
        }
    }
}
