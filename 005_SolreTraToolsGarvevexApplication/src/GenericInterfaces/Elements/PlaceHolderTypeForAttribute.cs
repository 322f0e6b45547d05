using System;

namespace SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces.Elements
{
    /// <summary>
    /// Marks a type as a placeholder for other types.
    /// </summary>
    [AttributeUsage(AttributeTargets.Class, AllowMultiple = true)]
    internal class PlaceHolderTypeForAttribute : Attribute
    {
        /// <summary>
        /// Gets the type that this class is supposed to provide a "plugin" placeholder for.
        /// </summary>
        public Type Type { get; private set; }
        /// <summary>
        /// Creates a new place holder attribute instance.
        /// </summary>
        /// <param name="type">The type that will be plugged in to the place holder.</param>
        public PlaceHolderTypeForAttribute(Type type)
        {
            // The target may itself be a placeholder; the expansion follows such chains, and a
            // cycle would never end.
            Type = type;
        }
    }
}
