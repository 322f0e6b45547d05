using SolreTra.Tools.Useful.DataStructures;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

namespace SolreTra.Tools.Garvevex.Objects.Elements
{
   /// <summary>
   /// Typed access to string attributes. Values are parsed and written with the invariant culture,
   /// so the stored text does not depend on the current culture.
   /// </summary>
   public static class AttributePropertyHandler<T> where T : struct, IConvertible
   {
      /// <summary>
      /// Get looks up the name as given, while Set builds it in the empty namespace. An attribute
      /// that is present but unparsable throws from Convert.ChangeType.
      /// </summary>
      public static T? Get(string name, ObjectElement parent)
      {
         string rawValue;

         // If the attribute doesn't exist, return null
         if (!parent.Attributes.TryGetValue(name, out rawValue))
         {
            return null;
         }

         // Parse the raw string to T
         return (T)Convert.ChangeType(rawValue, typeof(T), CultureInfo.InvariantCulture);
      }
      public static void Set(string name, ObjectElement parent, T? value)
      {
         DomName domName = DomNamespace.None.GetName(name);

         // If value is null, remove the attribute
         if (value == null)
         {
            // Removing an attribute that is not there is a no-op.
            if (parent.Attributes.Keys.Contains(domName))
            {
               parent.Attributes.Keys.Remove(domName);
            }
         }
         else
         {
            // Convert T to a string
            parent.Attributes[domName] = (string)Convert.ChangeType(value.Value, typeof(string), CultureInfo.InvariantCulture);
         }
      }
   }
}
