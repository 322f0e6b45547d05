/*
 * Names two ushort codes: Ip as 0, which is the default, and Si as 1.
 */
namespace SolreTra.Tools.Garvevex.Constants
{
    public enum UnitSetSet : ushort
    {
        Ip = 0,
        Si = 1,
    }
}
