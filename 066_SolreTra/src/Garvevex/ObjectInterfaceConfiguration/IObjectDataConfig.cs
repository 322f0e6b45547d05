#region Using Directives

using System;
using System.Collections.Generic;
using SolreTra.GarvevexIII.Constants;

#endregion
namespace SolreTra.Garvevex.ObjectInterfaceConfiguration
{
    /// <summary>
    /// This Interface holds the methods to get list of Key Data values, attribute 
    /// configuration values and referencing and referenced items map.
    /// </summary>
    public interface IObjectDataConfig
    {
        #region Interface Members
        /// <summary>
        /// Gets the list of key data configuration for list of item references.
        /// </summary>
        /// <param name="itemReferenceFqrs">A list of References.</param>
        /// <param name="attributeIds">A list of attribute Ids.</param>
        /// <param name="depthLevel">Number of levels to fetch the graph.</param>
        /// <param name="columnsFilters">Filters for Graph column formatting.</param>
        /// <param name="callback">An AsyncCallback delegate that references the method to invoke when the operation is complete.</param>
        /// <param name="callerState">A user-defined object that qualifies or contains information about an asynchronous operation.</param>
        IAsyncResult BeginGetItemKeyData(IList<string> itemReferenceFqrs, IList<int> attributeIds,
                                         int depthLevel, IList<int> columnsFilters, AsyncCallback callback, 
                                         object callerState);

        /// <summary>
        /// The overload without depthLevel; the depth used is set by the implementation.
        /// </summary>
        IAsyncResult BeginGetItemKeyData(IList<string> itemReferenceFqrs, IList<int> attributeIds,
                                         IList<int> columnsFilters, AsyncCallback callback, object callerState);

        /// <summary>
        /// Handles the 'End' of an asynchronous BeginGetItemKeyData request.
        /// </summary>
        /// <param name="asyncResult">The IAsyncResult returned from the 'Begin' request.</param>
        /// <returns>Returns a KeyData collection with configuration values.</returns>
        IList<KeyDataConfig> EndGetItemKeyData(IAsyncResult asyncResult);
        
        /// <summary>
        /// Gets the list of configuration values for requested attributes of the Items.
        /// </summary>
        /// <param name="itemReferenceFqrs">A list of References.</param>
        /// <param name="attributeIds">A list of Ids.</param>
        /// <param name="callback">An AsyncCallback delegate that references the method to invoke when the operation is complete.</param>
        /// <param name="callerState">A user-defined object that qualifies or contains information about an asynchronous operation.</param>
        IAsyncResult BeginGetAttributes(IList<string> itemReferenceFqrs, IList<int> attributeIds, 
                                        AsyncCallback callback, object callerState);

        /// <summary>
        /// Handles the 'End' of an asynchronous BeginGetAttributes request.
        /// </summary>
        /// <param name="asyncResult">The IAsyncResult returned from the 'Begin' request.</param>
        /// <returns>Returns an Attribute collection.</returns>
        IList<AttributeConfig> EndGetAttributes(IAsyncResult asyncResult);

        /// <summary>
        /// Gets  the items which have references to the specified item for one level only.
        /// </summary>
        /// <param name="itemReferenceFqrs">A list of References.</param>
        /// <param name="attributeIds">A list of Ids.</param>        
        /// <param name="callersCallback">An AsyncCallback delegate that references the method to invoke when the operation is complete.</param>
        /// <param name="callersState">A user-defined object that qualifies or contains information about an asynchronous operation.</param>
        IAsyncResult BeginGetReferencingItems(
            IList<string> itemReferenceFqrs, 
            IList<int> attributeIds,
            AsyncCallback callersCallback,
            object callersState);

        /// <summary>
        /// Gets  the items which have references to the specified item for multi level.
        /// </summary>
        /// <param name="itemReferenceFqrs">A list of References.</param>
        /// <param name="attributeIds">A list of Ids.</param>        
        /// <param name="depthLevel">Number of levels to fetch the graph.</param>
        /// <param name="callersCallback">An AsyncCallback delegate that references the method to invoke when the operation is complete.</param>
        /// <param name="callersState">A user-defined object that qualifies or contains information about an asynchronous operation.</param>
        IAsyncResult BeginGetReferencingItems(
            IList<string> itemReferenceFqrs, 
            IList<int> attributeIds,
            int depthLevel,
            AsyncCallback callersCallback,
            object callersState);

        /// <summary>
        /// Handles the 'End' of an asynchronous BeginGetReferencingItems request.
        /// </summary>
        /// <param name="callersContext">The IAsyncResult returned from the 'Begin' request.</param>
        /// <returns>A List of ItemReferenceMap objects containing referencing items.</returns>
        IList<ItemReferenceMap> EndGetReferencingItems(IAsyncResult callersContext);

        /// <summary>
        /// Gets the items that have references in the specified item for one level only.
        /// </summary>
        /// <param name="itemReferenceFqrs">A list of References.</param>
        /// <param name="attributeIds">A list of attribute Ids.</param>        
        /// <param name="callersCallback">An AsyncCallback delegate that references the method to invoke when the operation is complete.</param>
        /// <param name="callersState">A user-defined object that qualifies or contains information about an asynchronous operation.</param>
        IAsyncResult BeginGetReferencedItems(
            IList<string> itemReferenceFqrs, 
            IList<int> attributeIds,
            AsyncCallback callersCallback, object callersState);
        

        /// <summary>
        /// Gets the items that have references in the specified item for multi level.
        /// </summary>
        /// <param name="itemReferenceFqrs">A list of References.</param>
        /// <param name="attributeIds">A list of attribute Ids.</param>        
        /// <param name="depthLevel">Number of levels to fetch the graph.</param>
        /// <param name="callersCallback">An AsyncCallback delegate that references the method to invoke when the operation is complete.</param>
        /// <param name="callersState">A user-defined object that qualifies or contains information about an asynchronous operation.</param>
        IAsyncResult BeginGetReferencedItems(
            IList<string> itemReferenceFqrs, 
            IList<int> attributeIds,
            int depthLevel,
            AsyncCallback callersCallback, 
            object callersState);

        /// <summary>
        /// Handles the 'End' of an asynchronous BeginGetReferencedItems request.
        /// </summary>
        /// <param name="callersContext">The IAsyncResult returned from the 'Begin' request.</param>
        /// <returns>A List of ItemReferenceMap objects containing referenced items.</returns>
        IList<ItemReferenceMap> EndGetReferencedItems(IAsyncResult callersContext);

        /// <summary>
        /// Retrieves the graphic associated with the field controllers passed to this method
        /// if one exists in any of the devices with AD enabled. 
        /// </summary>
        /// <param name="classIds">List of classIds to determine if they are field controllers</param>
        /// <param name="callersCallback">An AsyncCallback delegate that references the method to invoke when the operation is complete.</param>
        /// <param name="callersState">A user-defined object that qualifies or contains information about an asynchronous operation.</param>
        /// <returns>An IAsyncResult object that represents the status of the asynchronous request</returns>
        IAsyncResult BeginGetFieldControllersAndGraphicAssociations(IEnumerable<ClassId> classIds,
            AsyncCallback callersCallback, object callersState);

        /// <summary>
        /// Returns the results of the BeginGetFieldControllersAndGraphicAssociations call.
        /// </summary>
        /// <param name="callersContext">The IAsyncResult returned </param>
        /// <returns>A populated ItemsReply that is associated with the results of the call.</returns>
        SolreTra.Garvevex.Navigation.ItemsReply EndGetFieldControllersAndGraphicAssociations(IAsyncResult callersContext);

        /// <summary>
        /// Retrieves all the graphics resource keys known to the garvevex site that are not
        /// referenced by anything
        /// </summary>
        /// <param name="callback">An AsyncCallback delegate that references the method to invoke when the operation is complete.</param>
        /// <param name="callerState">A user-defined object that qualifies or contains information about an asynchronous operation.</param>
        /// <returns>An IAsyncResult object that represents the status of the asynchronous request</returns>
        IAsyncResult BeginGetUnassignedGraphics(AsyncCallback callback, object callerState);

        /// <summary>
        /// Returns the results of the BeginGetUnassignedGraphics call.
        /// </summary>
        /// <param name="callersContext">The IAsyncResult returned by BeginGetUnassignedGraphics</param>
        /// <returns>A List containing all the graphics resource keys known to the garvevex 
        /// site that are not referenced by anything</returns>
        IList<SolreTra.Garvevex.Graphics.GraphicsResourceKey> EndGetUnassignedGraphics(IAsyncResult callersContext);
        #endregion
    }
}
