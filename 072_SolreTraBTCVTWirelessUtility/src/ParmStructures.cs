namespace SolreTra.BTCVT.WirelessUtility
{
    // The time and date of the last statistics reset, as the converter reports them (BACnet time and date octets).
    public struct TIME_PARM_Structure
    {
        public byte Hour;
        public byte Minute;
        public byte Second;
        public byte Hundredths;
    }

    public struct DATE_PARM_Structure
    {
        public byte Year;
        public byte Month;
        public byte Day;
        public byte DayOfWeek;
    }
}
