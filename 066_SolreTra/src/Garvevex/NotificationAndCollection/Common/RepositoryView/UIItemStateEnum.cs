namespace SolreTra.Garvevex.NotificationAndCollection.Common.RepositoryView
{
    /// <summary>
    /// This interface has the three possible states of an item on a view
    /// </summary>
    public enum UIItemStateEnum
    {
        Add,        // Adding an item onto a view.
        Remove,     // Removing an item from a view.
        Change      // Changing an item that already exists on a view.
    }
}
