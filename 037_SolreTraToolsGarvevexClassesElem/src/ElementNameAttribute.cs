/*
 * Tags an element class with a node name the factory maps to it; AllowMultiple lets one class
 * answer to several names, and subclasses don't inherit them.
 */
using System;

namespace SolreTra.Tools.Garvevex.Classes.Elements
{
    [AttributeUsage(AttributeTargets.Class, Inherited = false, AllowMultiple = true)]
    public sealed class ElementNameAttribute : Attribute
    {
        public string Name { get; private set; }
        public bool PreferForSerializing { get; private set; }

        public ElementNameAttribute(string name, bool preferForSerializing = false)
        {
            this.Name = name;
            this.PreferForSerializing = preferForSerializing;
        }
    }
}
