/*
 * Stores a TimeSpan as a public tick count with implicit conversions in both directions. A
 * TimeSpan can be assigned where this struct is expected and back again without losing precision.
 */
namespace SolreTra.GarvevexIII.SiteDirector
{
    public struct TimeSpanWrapper
    {
        public static implicit operator TimeSpanWrapper(System.TimeSpan value)
        {
            TimeSpanWrapper timeSpanWrapper;
            timeSpanWrapper.Ticks = value.Ticks;
            return timeSpanWrapper;
        }

        public static implicit operator System.TimeSpan(TimeSpanWrapper value)
        {
            return System.TimeSpan.FromTicks(value.Ticks);
        }

        public long Ticks;
    }


}
