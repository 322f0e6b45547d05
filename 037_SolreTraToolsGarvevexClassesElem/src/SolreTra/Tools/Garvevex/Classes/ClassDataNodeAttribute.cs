namespace SolreTra.Tools.Garvevex.Classes
{
    using System;

    /// <summary>
    /// Marks a class with the XML element name it maps to; only one per class, and subclasses do
    /// not inherit it.
    /// </summary>
    [AttributeUsage(AttributeTargets.Class, Inherited = false, AllowMultiple = false)]
    internal sealed class ClassDataNodeAttribute : Attribute
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="ClassDataNodeAttribute"/> class.
        /// </summary>
        /// <param name="xmlName">Name of the XML.</param>
        public ClassDataNodeAttribute(string xmlName)
        {
            this.XmlName = xmlName;
        }

        public string XmlName { get; private set; }
    }
}
