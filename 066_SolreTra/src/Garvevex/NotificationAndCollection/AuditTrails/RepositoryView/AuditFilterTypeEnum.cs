/*
 * Names the fields an audit view can filter on: dates, users, class, action, discard state and
 * origin.
 */
namespace SolreTra.Garvevex.NotificationAndCollection.AuditTrails.RepositoryView
{
    public enum AuditFilterTypeEnum
    {
        BeginDate,
        EndDate,
        Users,
        ClassIdentifier,
        ActionType,
        Discarded,
        OriginApplication,
        
    }
}
