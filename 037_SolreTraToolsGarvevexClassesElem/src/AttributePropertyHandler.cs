/*
 * Gives typed access to a ClassDataElement's text attributes. Get parses an attribute into a
 * nullable value type, Set writes a value back as text, and the string-name overloads turn the
 * name into a DomName first.
 */
namespace SolreTra.Tools.Garvevex.Classes.Elements
{
    using SolreTra.Tools.Useful.DataStructures;
    using System;
    using System.Globalization;
    using System.Linq;

    public static class AttributePropertyHandler<T> where T : struct, IConvertible
    {
        public static T? Get(DomName name, ClassDataElement parent)
        {
            // An absent attribute returns null. Present text is parsed with the invariant culture,
            // so "42" gives 42 whatever the locale, and text such as "abc" read as int makes
            // ChangeType throw.
            if (parent.Attributes.TryGetValue(name, out var result))
            {
                return (T)Convert.ChangeType(result, typeof(T), CultureInfo.InvariantCulture);
            }

            return null;
        }

        public static T? Get(string name, ClassDataElement parent)
        {
            // The name is placed in DomNamespace.None, so it matches unqualified attributes such
            // as "size".
            return Get(DomNamespace.None.GetName(name), parent);
        }

        public static void Set(DomName name, ClassDataElement parent, T? value)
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
                // The value is written through the invariant culture, so 42 is stored as "42".
                parent.Attributes[name] = (string)Convert.ChangeType(value.Value, typeof(string), CultureInfo.InvariantCulture);
            }
        }

        public static void Set(string name, ClassDataElement parent, T? value)
        {
            Set(DomNamespace.None.GetName(name), parent, value);
        }
    }
}
