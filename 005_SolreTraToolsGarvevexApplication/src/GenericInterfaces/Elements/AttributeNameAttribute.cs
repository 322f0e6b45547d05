/*
 * Marks a property with the name of the node attribute it maps to, one name per property.
 */
namespace SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces.Elements
{
    using System;

    [AttributeUsage(AttributeTargets.Property, AllowMultiple = false)]
    class AttributeNameAttribute : Attribute
    {
        public string Name { get; }

        public AttributeNameAttribute(string name)
        {
            Name = name;
        }
    }
}
