/*
 * Auto is 0, so a default value selects Auto.
 */
namespace SolreTra.Tools.Garvevex.Constants
{
    public enum MstpDataLinkCommunicationOptionSet : ushort
    {
        Auto = 0,
        SubordinateOnly = 1,
        Disabled = 2,
    }
}
