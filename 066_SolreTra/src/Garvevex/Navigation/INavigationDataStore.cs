/*
 * Synchronous write side of navigation: it updates or deletes trees and adds, updates or deletes
 * items from request objects, and DeleteAllTrees takes no request.
 */
#region Using Directives

using SolreTra.Garvevex.ObjectInterface;


#endregion // Using Directives

namespace SolreTra.Garvevex.Navigation
{
    public interface INavigationDataStore
    {
        void UpdateTree(UpdateTreeRequest request);
        void DeleteTree(DeleteTreeRequest request);
        void DeleteItem(DeleteItemRequest request);
        void AddItem(AddItemRequest request);
        void UpdateItem(UpdateItemRequest request);
        void DeleteAllTrees();
    }
}
