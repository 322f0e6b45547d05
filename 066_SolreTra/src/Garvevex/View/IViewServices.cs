using SolreTra.GarvevexIII.Constants;
using SolreTra.GarvevexIII.CoreXmlDatatypes;

namespace SolreTra.Garvevex.View
{
    /// <summary>
    /// Services relating to views.
    /// </summary>
    public interface IViewServices
    {
        /// <summary>
        /// Gets a detailed view of the requested view. The view returned is a combination of the view defaults together with any site configured overrides.
        /// </summary>
        /// <param name="reference">The fully qualified reference of the the parent object containing the specified view.</param>
        /// <param name="viewId">The unique id of the desired view.</param>
        /// <param name="editMode">Indicates if the view will be edited and therefore may return locked properties.</param>
        /// <param name="useDictionary">Indicates if the dictionary should be used to look up property names and descriptions.</param>
        /// <returns><c>viewData</c></returns>
        viewData GetView(string reference, int viewId, bool editMode, bool useDictionary);

        /// <summary>
        /// Gets a list of available views based upon the reference of an object.
        /// </summary>
        /// <param name="reference">The fully qualified reference of the the parent object containing the specified view list.</param>
        /// <param name="activeViewsOnly">Indicates that only active (not marked as disabled) views should be returned.</param>
        /// <param name="returnDefaultView">Indicates the default view should be returned first. This allows the UI to not need to determine which view is the default view</param>
        /// <param name="editMode">Ensures that the default view cannot be disabled if this view is to be edited.</param>
        /// <param name="useDictionary">Indicates if the dictionary should be used to look up view names.</param>
        /// <returns><c>viewList</c></returns>
        viewList GetViewList(string reference, bool activeViewsOnly, bool returnDefaultView, bool editMode, bool useDictionary);

        /// <summary>
        /// Begin Get TagAndPath navView.
        /// </summary>
        /// <param name="reference">Reference of the Parent.</param>
        /// <param name="recursiveDepth">The desired Recursive Depth to be returned from the View Server.</param>
        /// <param name="includeExtensions">Indicates whether the call should include extensions.</param>
        /// <param name="userCallback">User callback.</param>
        /// <param name="userState">The user's state.</param>
        /// <returns>An IAsyncResult or null, if unable to queue the request for processing.</returns>
        System.IAsyncResult BeginGetNavView(string reference, int recursiveDepth, bool includeExtensions, System.AsyncCallback userCallback, object userState);

        /// <summary>
        /// Begin Get TagAndPath navView.
        /// </summary>
        /// <param name="reference">Reference of the Parent.</param>
        /// <param name="classId">The desired ClassId to be returned from the View Server.</param>
        /// <param name="userCallback">User callback.</param>
        /// <param name="userState">The user's state.</param>
        /// <returns>An IAsyncResult or null, if unable to queue the request for processing.</returns>
        System.IAsyncResult BeginGetNavView(string reference, ClassId classId, System.AsyncCallback userCallback, object userState);

        /// <summary>
        /// Begin Get TagAndPath navView.
        /// </summary>
        /// <param name="reference">Reference of the Parent.</param>
        /// <param name="viewId">The view Id.</param>
        /// <param name="recursiveDepth">The desired Recursive Depth to be returned from the View Server.</param>
        /// <param name="includeExtensions">Indicates whether the call should include extensions.</param>
        /// <param name="classId">The desired ClassId to be returned from the View Server.</param>
        /// <param name="classVersion">The class version.</param>
        /// <param name="userCallback">User callback.</param>
        /// <param name="userState">The user's state.</param>
        /// <returns>An IAsyncResult or null, if unable to queue the request for processing.</returns>
        System.IAsyncResult BeginGetNavView(string reference, ushort viewId, int recursiveDepth, bool includeExtensions, ClassId classId, string classVersion, System.AsyncCallback userCallback, object userState);

        /// <summary>
        /// Begin Get TagAndPath navView.
        /// </summary>
        /// <param name="reference">Reference of the Parent.</param>
        /// <param name="viewType">The desired view type like KeyData, Comparison etc.</param>
        /// <param name="viewId">The view Id.</param>
        /// <param name="recursiveDepth">The desired Recursive Depth to be returned from the View Server.</param>
        /// <param name="includeExtensions">Indicates whether the call should include extensions.</param>
        /// <param name="classId">The desired ClassId to be returned from the View Server.</param>
        /// <param name="classVersion">The class version.</param>
        /// <param name="userCallback">User callback.</param>
        /// <param name="userState">The user's state.</param>
        /// <returns>An IAsyncResult or null, if unable to queue the request for processing.</returns>
        System.IAsyncResult BeginGetNavView(string reference, int viewType, ushort viewId, int recursiveDepth, bool includeExtensions, ClassId classId, string classVersion, System.AsyncCallback userCallback, object userState);

        /// <summary>
        /// End Get TagAndPath navView.
        /// </summary>
        /// <param name="callersContext">The caller's state info that resulted from calling the Begin.</param>
        /// <returns>The NavView associated with the ViewServer.GetNavView call.</returns>
        navView EndGetNavView(System.IAsyncResult callersContext);
    }
}
