/*
 * Names the three formats a reference can be written in.
 */
using SolreTra.Tools.Useful.DataStructures;

namespace SolreTra.Tools.Garvevex.Objects
{
    public enum ReferenceFormat
    {
        FullyQualified,
        ExternalBACoid,
        BACoid,
    }
}
