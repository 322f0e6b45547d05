/*
 * Codes device region categories as ushort values 0 to 11, each tagged with a DisplayString
 * attribute holding its display label.
 */
using SolreTra.Tools.Garvevex.Constants.Common;

namespace SolreTra.Tools.Garvevex.Constants
{
    public enum DeviceRegionCategorySet : ushort
    {
        [DisplayString("Asia MSTP/N2")]
        AsiaMstpN2 = 0,
        [DisplayString("Europe Romutec")]
        EuropeRomutec = 1,
        [DisplayString("Global MSTP")]
        GlobalMstp = 2,
        [DisplayString("Global MSTP/N2")]
        GlobalMstpN2 = 3,
        [DisplayString("Japan MSTP")]
        JapanMstp = 4,
        [DisplayString("Japan MSTP/N2")]
        JapanMstpN2 = 5,
        [DisplayString("FX MSTP")]
        FxMstp = 6,
        [DisplayString("FX MSTP/N2")]
        FxMstpN2 = 7,
        [DisplayString("Global IP")]
        GlobalIp = 8,
        /// <summary>
        /// Values are not grouped by region: AsiaMstp is 9 while AsiaMstpN2 is 0, so code must
        /// compare values, not order.
        /// </summary>
        [DisplayString("Asia MSTP")]
        AsiaMstp = 9,
        [DisplayString("Global N2")]
        GlobalN2 = 10,
        [DisplayString("FX N2")]
        FxN2 = 11,
    }
}
