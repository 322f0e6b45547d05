/*
 * Marker for a property that receives an element's text content.
 */
namespace SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces.Elements
{
    using System;

    [AttributeUsage(AttributeTargets.Property)]
    class ContentAttribute : Attribute
    {
    }
}
