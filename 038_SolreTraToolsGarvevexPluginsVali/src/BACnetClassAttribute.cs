/*
 * Marks a plugin class or one method with a BACnet class id; class-level and method-level ids are
 * combined for each qualifying method.
 */
using System;
using SolreTra.Tools.Garvevex.Constants;

namespace SolreTra.Tools.Garvevex.Plugins.Validations
{
    [AttributeUsage(AttributeTargets.Class | AttributeTargets.Method, AllowMultiple = true)]
    public class BACnetClassAttribute : Attribute
    {
        public ClassSet Id { get; private set; }

        public BACnetClassAttribute(ClassSet id)
        {
            Id = id;
        }
    }
}
