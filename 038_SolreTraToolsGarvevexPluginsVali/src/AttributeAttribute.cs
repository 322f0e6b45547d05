/*
 * Tags a validation method with an attribute id; several may be stacked, and the method is filed
 * under each one.
 */
using System;
using SolreTra.Tools.Garvevex.Constants;

namespace SolreTra.Tools.Garvevex.Plugins.Validations
{
    [AttributeUsage(AttributeTargets.Method, AllowMultiple = true)]
    public class AttributeAttribute : Attribute
    {
        public AttributeSet Id { get; private set; }

        public AttributeAttribute(AttributeSet id)
        {
            Id = id;
        }
    }
}
