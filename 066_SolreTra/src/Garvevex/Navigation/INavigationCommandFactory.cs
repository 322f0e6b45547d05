/*
 * Builds navigation commands. Reads of attribute values, ancestors, items, tree info, tree lists
 * and details, and items by BACoid return typed replies. Item and tree changes return Nothing.
 * Most take a request object and match a method of the navigation data interface or the navigation
 * data store.
 */
#region Using Directives

using System.Collections.Generic;

using SolreTra.Garvevex.ObjectInterface;
using SolreTra.GarvevexIII.CoreXmlDatatypes;
using SolreTra.GarvevexIII.Constants;


#endregion // Using Directives

namespace SolreTra.Garvevex.Navigation
{
    public interface INavigationCommandFactory
    {
        /// <summary>
        /// Takes a ReadAttributesObject and yields a single object, whereas the data interface's
        /// read takes a ReadAttributesRequest and returns objects.
        /// </summary>
        ICommand<SolreTra.GarvevexIII.CoreXmlDatatypes.@object> CreateGetAttributeValuesCommand(
                ReadAttributesObject request);
        ICommand<ItemsReply> CreateGetAncestorsCommand(string reference, 
                Depth depth, IList<AttributeIdValuePair> filters);    
        ICommand<ItemsReply> CreateGetItemsCommand(ItemsRequest request);
        ICommand<TreeInfoReply> CreateGetTreeInfoCommand(TreeInfoRequest request);
        ICommand<TreeListReply> CreateGetTreeListCommand();
        ICommand<TreeListDetailsReply> CreateGetTreeListDetailsCommand();
        ICommand<TreeReply> CreateGetTreeCommand(TreeRequest request);
        ICommand<TreeListDetailsReply> CreateGetTreeDetailsCommand(TreeRequest request);
        ICommand<ItemsByBACoidReply> CreateGetItemsByBACoidCommand(ItemsByBACoidRequest request);
        
        /// <summary>
        /// These write commands correspond to the navigation data store methods of the same names
        /// and carry no result value.
        /// </summary>
        ICommand<Nothing> CreateDeleteItemCommand(DeleteItemRequest request);
        ICommand<Nothing> CreateUpdateItemCommand(UpdateItemRequest request);
        ICommand<Nothing> CreateAddItemCommand(AddItemRequest request);
        ICommand<Nothing> CreateUpdateTreeCommand(UpdateTreeRequest request);
        ICommand<Nothing> CreateDeleteTreeCommand(DeleteTreeRequest request);
        ICommand<Nothing> CreateDeleteAllTreesCommand();

        ICommand<ItemsReply> CreateSearchItemsCommand(SearchItemsRequest request);
        /// <summary>
        /// The two overloads match the two BeginSearchItems forms of the navigation data interface,
        /// one with includeParents and one without.
        /// </summary>
        ICommand<ItemsReply> CreateSearchItemsCommand(SearchItemsRequest request, bool includeParents);

        ICommand<ItemsReply> CreateGetFieldControllersAndGraphicAssociationsCommand(IList<ClassId> classIds);

        ICommand<IList<SolreTra.Garvevex.Navigation.NetworkSearchResult>> CreateNetworkSearchCommand(
            NetworkSearchRequest networkSearchRequest);
    }
}
