/*
 * Three-way acknowledgement-required option, with Ignore as a third state beside True and False.
 */
namespace SolreTra.Garvevex.EventManagement.Alarm
{
    public enum AckRequiredOption
    {
        True = 0,
        False = 1,
        Ignore = 2
    }
}
