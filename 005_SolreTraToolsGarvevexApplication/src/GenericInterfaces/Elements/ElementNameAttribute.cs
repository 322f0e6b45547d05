/*
 * Class-level attribute giving the element name a class maps to; several may be applied, and
 * subclasses do not inherit it.
 */
namespace SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces.Elements
{
    using System;

    [AttributeUsage(AttributeTargets.Class, Inherited = false, AllowMultiple = true)]
    sealed class ElementNameAttribute : Attribute
    {
        public string Name { get; private set; }

        public ElementNameAttribute(string name)
        {
            Name = name;
        }
    }
}
