/*
 * Names the fields an event view can filter on, including categories, dates, alarm type, priority
 * bounds, acknowledgement and completion.
 */
namespace SolreTra.Garvevex.NotificationAndCollection.EventManagement.RepositoryView
{
    public enum EventFilterTypeEnum
    {
        Categories,
        BeginDate,
        EndDate,
        AlarmType,
        MinPriority,
        MaxPriority,
        AckRequired,
        Acknowledged,
        Completed,
        Discarded,
        Users,
        UserDefinedCategories
    }
}
