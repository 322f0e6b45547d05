/*
 * Distinguishes a change list from an initialized list, backed by uint.
 */
namespace SolreTra.Garvevex.NotificationAndCollection.Common.RepositoryView
{
    public enum ViewListTypeEnum : uint
    {
        ChangeList,
        InitializedList
    }
}
