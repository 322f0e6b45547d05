/*
 * Attaches a display text to an enum field; it applies to fields only, with one text per field.
 */
namespace SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces.Elements
{
    using System;

    [AttributeUsage(AttributeTargets.Field)]
    sealed class EnumEntryTextAttribute : Attribute
    {
        public string Text { get; }

        public EnumEntryTextAttribute(string text)
        {
            Text = text;
        }
    }
}
