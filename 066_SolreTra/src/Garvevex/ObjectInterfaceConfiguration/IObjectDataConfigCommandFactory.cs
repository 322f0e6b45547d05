#region Using Directives
using System.Collections.Generic;
using SolreTra.Garvevex.Navigation;
using SolreTra.GarvevexIII.Constants;
#endregion
namespace SolreTra.Garvevex.ObjectInterfaceConfiguration
{
    /// <summary>
    /// This Interface holds the methods to create the respective commands.
    /// </summary>
    public interface IObjectDataConfigCommandFactory
    {
        #region Interface Members
        
        /// <summary>
        /// Creates a command to fetch the list of key data configuration for the list of item references.
        /// </summary>
        /// <param name="itemReferenceFqrs">A list of References.</param>
        /// <param name="attributeIds">A list of attribute Ids.</param>
        /// <param name="depthLevel">Number of levels to fetch the graph.</param>
        /// <param name="columnFilters">A list of attribute ids to filter the return</param>
        ICommand<IList<KeyDataConfig>> CreateGetItemKeyDataCommand(IList<string> itemReferenceFqrs, 
            IList<int> attributeIds, int depthLevel, IList<int> columnFilters);        
        
        /// <summary>
        /// Creates a command to fetch the list of attribute configuration for list of Items.
        /// </summary>
        /// <param name="itemReferenceFqrs">A list of References.</param>
        /// <param name="attributeIds">A list of Ids.</param>
        ICommand<IList<AttributeConfig>> CreateGetAttributesCommand(IList<string> itemReferenceFqrs, IList<int> attributeIds);

        /// <summary>
        /// Creates a command to fetch the list of Item references that are graphically referencing by the specified item for one level only.
        /// </summary>
        /// <param name="itemReferenceFqrs">A list of References.</param>
        /// <param name="attributeIds">A list of Ids.</param>        
        /// <param name="depthLevel">Number of levels to fetch the graph.</param>
        ICommand<IList<ItemReferenceMap>> CreateGetReferencingItemsCommand(
                IList<string> itemReferenceFqrs, IList<int> attributeIds, int depthLevel);

        /// <summary>
        /// Builds the command that fetches the items that the given items refer to, down to
        /// depthLevel levels.
        /// </summary>
        ICommand<IList<ItemReferenceMap>> CreateGetReferencedItemsCommand(
                IList<string> itemReferenceFqrs, IList<int> attributeIds, int depthLevel);

        /// <summary>
        /// Creates a command to retrieve an item reference for the graphic associated with the field
        /// controller specified.
        /// </summary>
        /// <param name="classIds">List of classIds to determine if they are field controllers</param>
        ICommand<ItemsReply> CreateGetFieldControllersAndGraphicAssociationsCommand(IEnumerable<ClassId> classIds);

        /// <summary>
        /// Creates a command to retrieve references of all graphics resource keys known to the garvevex site that are not
        /// referenced by anything.
        /// </summary>
        ICommand<IList<SolreTra.Garvevex.Graphics.GraphicsResourceKey>> CreateGetUnassignedGraphicsCommand();
        #endregion
    }
}
