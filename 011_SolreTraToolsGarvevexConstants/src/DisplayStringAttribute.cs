/*
 * Attaches one display string to an enum field; GetDisplayString reads it back through reflection,
 * returning null when absent.
 */
using System;

namespace SolreTra.Tools.Garvevex.Constants
{
    [AttributeUsage( AttributeTargets.Field, Inherited = false, AllowMultiple = false )]
    internal sealed class DisplayStringAttribute : Attribute
    {
        public string DisplayString { get; private set; }

        public DisplayStringAttribute( string s )
        {
            DisplayString = s;
        }
    }
}
