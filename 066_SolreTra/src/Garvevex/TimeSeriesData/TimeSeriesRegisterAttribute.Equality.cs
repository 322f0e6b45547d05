/*
 * Compares register attributes field by field with == on attribute, minCovTime, maxDeliverydelay,
 * start and end.
 */
namespace SolreTra.Garvevex.TimeSeriesData
{
    public partial class TimeSeriesRegisterAttribute
    {
        public bool Equals(TimeSeriesRegisterAttribute other)
        {
            return other != null
                && attribute == other.attribute
                && minCovTime == other.minCovTime
                && maxDeliverydelay == other.maxDeliverydelay
                && start == other.start
                && end == other.end;
        }

        public override int GetHashCode()
        {
            // The hash leaves out start and end, so attributes that differ only there share a hash
            // but are still unequal.
            return attribute.GetHashCode() * 397 ^ minCovTime.GetHashCode() ^ maxDeliverydelay.GetHashCode();
        }
    }
}
