/*
 * Marker with no data, applied to fields or properties that hold child elements.
 */
namespace SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces.Elements
{
    using System;

    [AttributeUsage(AttributeTargets.Field | AttributeTargets.Property, AllowMultiple = false)]
    class ChildElementAttribute : Attribute
    {
    }
}
