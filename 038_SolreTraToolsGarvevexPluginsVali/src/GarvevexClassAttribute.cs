/*
 * Marks a plugin class or method with a Garvevex class id, matched directly against the id of the
 * class being validated.
 */
using System;
using SolreTra.Tools.Garvevex.Constants;

namespace SolreTra.Tools.Garvevex.Plugins.Validations
{
    [AttributeUsage(AttributeTargets.Class | AttributeTargets.Method, AllowMultiple = true)]
    public class GarvevexClassAttribute : Attribute
    {
        public ClassSet Id { get; private set; }

        public GarvevexClassAttribute(ClassSet id)
        {
            Id = id;
        }
    }
}
