#region Using Directives

using System;
using System.Collections.Generic;

using SolreTra.Garvevex;
using SolreTra.GarvevexIII.CoreXmlDatatypes;

using System.Runtime.CompilerServices;
using SolreTra.Garvevex.Commanding;
using SolreTra.Garvevex.Database;
using SolreTra.Garvevex.Item;
using SolreTra.Garvevex.View;

#endregion // Using Directives

namespace SolreTra.Garvevex.Navigation
{
    #region IClassDataRepository

    /// <summary>
    /// This is our publically viewable interface for the ClassDataRepository (named for the repositories
    /// functionality that had to do with link.dat's and was essentially independent of any UI ideas.  Therefore, 
    /// it was logical to call this the Navigation Repository, since we are getting navigation info for presetation
    /// on client UI's.  Therefore this interface must be the combination of the UI related Navigation interfaces
    /// and the client/service interface that the Cobra UI's will use to get at the core library to get to the
    /// underlying service data.
    /// </summary>
    public interface IClassDataRepository : ICommandServices, IViewServices
    {
        /// <summary>
        /// classId is nullable; when null, only the reference identifies the item.
        /// </summary>
        IAsyncResult BeginGetItemDefinition(string reference, ushort? classId, AsyncCallback callersCallback,
            object callersState);
        SolreTra.Garvevex.Navigation.ItemDefinition EndGetItemDefinition(IAsyncResult callersContext);

        /// <summary>
        /// Looks up the definition from a fully qualified reference, without a class id.
        /// </summary>
        IAsyncResult BeginGetItemDefinitionByFqr(string reference, AsyncCallback callersCallback, 
            object callersState);
        SolreTra.Garvevex.Navigation.ItemDefinition EndGetItemDefinitionByFqr(IAsyncResult callersContext);

        /// <summary>
        /// Gets the capabilities of the given attributes for a class on a device.
        /// </summary>
        IAsyncResult BeginGetAttributeCapabilities(IEnumerable<AttributeValue> attrs, ushort classid,
            string deviceReference, AsyncCallback callersCallback, object callersState);
        IList<AttributeCapabilities> EndGetAttributeCapabilities(IAsyncResult callersContext);

        /// <summary>
        /// Same as BeginGetAttributeCapabilities, but the class and device come from a fully
        /// qualified reference.
        /// </summary>
        IAsyncResult BeginGetAttributeCapabilitiesByFqr(IEnumerable<AttributeValue> attrs, string reference,
            AsyncCallback callersCallback, object callersState);
        IList<AttributeCapabilities> EndGetAttributeCapabilitiesByFqr(IAsyncResult callersContext);

        /// <summary>
        /// Children whose class id is in excludedClassIds do not count toward the result.
        /// </summary>
        IAsyncResult BeginCheckItemHasAnyChildren(string reference, IEnumerable<Int32> excludedClassIds,
            AsyncCallback callersCallback, object callersState);
        bool EndCheckItemHasAnyChildren(IAsyncResult callersContext);

        IAsyncResult BeginConfigurableDataCheck(string reference, AsyncCallback callersCallback, object callersState);
        bool EndConfigurableDataCheck(IAsyncResult callersContext);

        /// <summary>
        /// Lists the device references that are returned as non-OA.
        /// </summary>
        IAsyncResult BeginGetNonOADeviceList(AsyncCallback callersCallback, object callersState);
        IList<string> EndGetNonOADeviceList(IAsyncResult callersContext);
    }

    #endregion // IClassDataRepository

    #region IClassDataFactory

    /// <summary>
    /// Each method builds the command behind one IClassDataRepository operation or view service.
    /// </summary>
    public interface IClassDataCommandFactory
    {
        ICommand<XmlCommandView> CreateGetCommandViewCommand(string request);
        ICommand<ItemDefinition> CreateGetItemDefinition(string reference, ushort? classId);
        ICommand<ItemDefinition> CreateGetItemDefinitionByFqr(string reference);
        ICommand<IList<AttributeCapabilities>> CreateGetAttributeCapabilities(IEnumerable<AttributeValue> attrs,
            ushort classid, string deviceReference);
        ICommand<IList<AttributeCapabilities>> CreateGetAttributeCapabilitiesByFqr(IEnumerable<AttributeValue> attrs,
            string reference);

        ICommand<viewData> CreateGetViewCommand(string reference, int viewId, bool editMode);
        /// <summary>
        /// activeViewsOnly limits the list to active views; returnDefaultView also returns the
        /// default view.
        /// </summary>
        ICommand<viewList> CreateGetViewListCommand(string reference, bool activeViewsOnly, bool returnDefaultView, bool editMode);

        /// <summary>
        /// recursiveDepth sets how many levels below the reference the view covers.
        /// </summary>
        ICommand<navView> CreateGetNavViewCommand(string reference, int viewType, ushort viewId, int recursiveDepth,
            bool includeExtensions, int classId, string classVersion);
        ICommand<bool> CreateItemHasAnyChildrenCommand(string reference, IEnumerable<Int32> excludedClassIds);
        ICommand<bool> CreateConfigurableDataCheckCommand(string reference);
        ICommand<IList<string>> CreateGetNonOADeviceListCommand();
    }

    #endregion
}
