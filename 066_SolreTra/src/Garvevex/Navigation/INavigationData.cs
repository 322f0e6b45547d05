/*
 * Navigation reads as Begin/End pairs: each Begin returns an IAsyncResult that must be passed to
 * its matching End, which returns the typed reply. It covers attribute values, ancestors to a
 * given Depth, items, search, tree lists and details, tree info, whole trees, items by BACoid and
 * network search.
 */
#region Using Directives

using System;
using System.Collections.Generic;
using SolreTra.Garvevex.ObjectInterface;
using SolreTra.GarvevexIII.CoreXmlDatatypes;
using SolreTra.GarvevexIII.Constants;

using SolreTra.Garvevex.Navigation;

#endregion // Using Directives

namespace SolreTra.Garvevex.Navigation
{
    public interface INavigationData
    {
        /// <summary>
        /// Begin takes a ReadAttributesRequest, while End returns an objects collection.
        /// </summary>
        IAsyncResult BeginGetAttributeValues(ReadAttributesRequest request, AsyncCallback callersCallback,
            object callersState);
        objects EndGetAttributeValues(IAsyncResult callersContext);

        /// <summary>
        /// Depth offers One, Two or Infinite, and Infinite is zero, so any code that treats depth
        /// as a level count must handle zero separately.
        /// </summary>
        IAsyncResult BeginGetAncestors(string reference, Depth depth, IList<AttributeIdValuePair> filters,
            AsyncCallback callersCallback, object callersState);
 
        ItemsReply EndGetAncestors(IAsyncResult callersContext);
        IAsyncResult BeginGetItems(ItemsRequest request, AsyncCallback callersCallback, object callersState);
        ItemsReply EndGetItems(IAsyncResult callersContext);

        IAsyncResult BeginSearchItems(SearchItemsRequest request, AsyncCallback callersCallback, object callersState);
        /// <summary>
        /// Both search overloads finish with the same EndSearchItems.
        /// </summary>
        IAsyncResult BeginSearchItems(SearchItemsRequest request, bool includeParents, AsyncCallback callersCallback, object callersState);
        ItemsReply EndSearchItems(IAsyncResult callersContext);

        IAsyncResult BeginGetTreeList(AsyncCallback callersCallback, object callersState);
        TreeListReply EndGetTreeList(IAsyncResult callersContext);

        IAsyncResult BeginGetTreeListDetails(AsyncCallback callersCallback, object callersState);
        TreeListDetailsReply EndGetTreeListDetails(IAsyncResult callersContext);

        IAsyncResult BeginGetTreeInfo(TreeInfoRequest request, AsyncCallback callersCallback, object callersState);
        TreeInfoReply EndGetTreeInfo(IAsyncResult callersContext);

        //WARNING - these tree calls are just intended for the OnlinePurge utility!
        IAsyncResult BeginGetTree(TreeRequest request, AsyncCallback callersCallback, object callersState);
        TreeReply EndGetTree(IAsyncResult callersContext);

        IAsyncResult BeginGetTreeDetails(TreeRequest request, AsyncCallback callersCallback, object callersState);
        /// <summary>
        /// Tree details returns the same reply type as tree list details.
        /// </summary>
        TreeListDetailsReply EndGetTreeDetails(IAsyncResult callersContext);

        IAsyncResult BeginGetItemsByBACoid(ItemsByBACoidRequest request, AsyncCallback callersCallback, object callersState);
        ItemsByBACoidReply EndGetItemsByBACoid(IAsyncResult callersContext);

        IAsyncResult BeginNetworkSearch(NetworkSearchRequest networkSearchRequest, AsyncCallback callback, object callerState);
        IList<NetworkSearchResult> EndNetworkSearch(IAsyncResult asyncResult);
    }
}
