/*
 * Reads and writes a ClassDataElement attribute as a nullable bool, looked up by its plain string
 * name. Set stores true as "1" and false as "0".
 */
namespace SolreTra.Tools.Garvevex.Classes.Elements
{
    using SolreTra.Tools.Useful.DataStructures;
    using SolreTra.Tools.Useful.Extensions;
    using SolreTra.Tools.Useful.Xml;
    using System.Linq;

    public static class BooleanAttributeHandler
    {
        public static bool? Get(string name, ClassDataElement parent)
        {
            if (parent.Attributes.TryGetValue(name, out var result))
            {
                // The ToBoolean extension decides how the stored text is read. An absent attribute
                // gives null, not false.
                return result.ToBoolean();
            }
                
            return null;
        }

        public static void Set(string name, ClassDataElement parent, bool? value)
        {
            if (value == null)
            {
                if (parent.Attributes.Keys.Contains(name))
                {
                    parent.Attributes.Keys.Remove(name);
                }
            }
            else
            {
                parent.Attributes[name] = value.Value ? "1" : "0";
            }
        }
    }
}
