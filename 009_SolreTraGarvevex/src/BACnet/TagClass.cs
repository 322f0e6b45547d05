/*
 * Tag class values: application is 0 and context-specific is 1.
 */
namespace SolreTra.Garvevex.BACnet
{
    internal enum TagClass
    {
        Application = 0,
        ContextSpecific = 1
    }
}
