/*
 * Tags element classes with the XML element name that ObjectElement.ElementName reads by
 * reflection when nodes are written.
 */
using System;
using System.Linq;

namespace SolreTra.Tools.Garvevex.Objects.Elements
{
   [AttributeUsage(AttributeTargets.All, Inherited = false, AllowMultiple = true)]
   sealed public class ElementNameAttribute : Attribute
   {
      // This is a positional argument
      public ElementNameAttribute(string name)
      {
         this.Name = name;
      }

      public string Name { get; private set; }
   }
}
