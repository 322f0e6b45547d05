/*
 * Ancestor lookup depth: One, Two, or Infinite, which has the value zero.
 */
namespace SolreTra.Garvevex.Navigation
{
    public enum Depth
    {
        Infinite = 0,
        One = 1,
        Two = 2
    }
}
