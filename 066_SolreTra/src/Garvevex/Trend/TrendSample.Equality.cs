/*
 * Value equality for trend samples; the hash uses only date, time and tag, a subset of what Equals
 * compares, so equal samples always hash alike.
 */
namespace SolreTra.Garvevex.Trend
{
    public sealed partial class TrendSample
    {
        /// <summary>Samples are equal when every part of them is equal.</summary>
        public bool Equals(TrendSample other)
        {
            return other != null
                && sampleDate.Equals(other.sampleDate)
                && sampleTime.Equals(other.sampleTime)
                && Equals(sampleStatusFlags, other.sampleStatusFlags)
                && Equals(sampleValue, other.sampleValue)
                && Equals(optionalValue, other.optionalValue)
                && tag == other.tag;
        }

        public override int GetHashCode()
        {
            // This reads as (date * 397) ^ time ^ tag, because * binds before ^.
            return sampleDate.GetHashCode() * 397 ^ sampleTime.GetHashCode() ^ tag.GetHashCode();
        }
    }
}
