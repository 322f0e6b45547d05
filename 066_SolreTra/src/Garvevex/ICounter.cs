/*
 * Declares a counter contract: Next returns an int, and Reset returns nothing.
 */
namespace SolreTra.Garvevex
{
    #region Counters

    public interface ICounter
    {
        int Next();
        void Reset();
    }

    #endregion Counters
}
