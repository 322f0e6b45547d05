/*
 * Values are codes, not rates: _19200 is 3, Auto is 0.
 */
namespace SolreTra.Tools.Garvevex.Constants
{
    public enum MstpDataLinkBaudRateSet : ushort
    {
        Auto = 0,
        _1200 = 1,
        _9600 = 2,
        _19200 = 3,
        _38400 = 4,
        _76800 = 5,
    }
}
