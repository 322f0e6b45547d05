/*
 * Adds change events to the attribute-reading data source. Created, updated, pre-delete and
 * deleted events carry ObjectChangeEventArgs, while BulkUpdate carries DataSourceChangedEventArgs.
 * UpdateAllItemsCache uses plain EventHandler and carries no data.
 */
using System;
using SolreTra.Garvevex.Item;
using SolreTra.Garvevex.ObjectInterface;


namespace SolreTra.Garvevex.ObjectInterface
{

    /// <summary>
    /// An IObjectValueDataSource that generates events when object value data changes.
    /// </summary>
    public interface IObservableObjectValueDataSource : IObjectValueDataSource
    {

        event EventHandler<ObjectChangeEventArgs> ObjectCreated;
        event EventHandler<ObjectChangeEventArgs> ObjectUpdated;
        event EventHandler<ObjectChangeEventArgs> PrepareDelete;
        event EventHandler<ObjectChangeEventArgs> ObjectDeleted;
        event EventHandler<DataSourceChangedEventArgs> BulkUpdate;
        event EventHandler UpdateAllItemsCache;
    }
}
