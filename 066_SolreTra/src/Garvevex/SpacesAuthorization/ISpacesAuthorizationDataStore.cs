using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;

namespace SolreTra.Garvevex.SpacesAuthorization
{
    /// <summary>
    /// Interface for asynchronous primary Spaces Authorization CRUD operations.
    /// </summary>
    [SuppressMessage(
        "Microsoft.Design", "CA1003:UseGenericEventHandlerInstances", Justification = "Will be addressed in garvevex-harvester-service project.")]
    public interface ISpacesAuthorizationDataStore
    {
        /// <summary>
        /// Begins an asynchronous get user ids operation.
        /// </summary>
        /// <param name="callback">Delegate to the callback method</param>
        /// <param name="callerState">The caller's state</param>
        /// <returns>An asynchronous get user ids result</returns>
        IAsyncResult BeginGetUserIds(AsyncCallback callback, object callerState);

        /// <summary>
        /// Called to end an asynchronous get user ids operation.
        /// </summary>
        /// <param name="asyncResult">Outstanding asynchronous request</param>
        /// <returns>List of unique userIds</returns>
        List<int> EndGetUserIds(IAsyncResult asyncResult);

        /// <summary>
        /// Begins the asynchronous operation to get user specific permissions from data store
        /// </summary>
        /// <param name="userId">Unique Identifier of the user</param>
        /// <param name="callback">The asynchronous callback method.</param>
        /// <param name="callerState">Info from the ISchedule.</param>
        /// <returns>Asynchronous get permissions result</returns>
        IAsyncResult BeginGetPermissions(
            int userId,
            AsyncCallback callback,
            object callerState);

        /// <summary>
        /// Ends the asynchronous operation to get user specific permissions from data store
        /// </summary>
        /// <param name="asyncResult">Asynchronous end get user permissions result.</param>
        /// <returns>List of user specific permission space identifiers.</returns>
        List<SpacesAuthorization> EndGetPermissions(IAsyncResult asyncResult);

        /// <summary>
        /// Asynchronous call to merge explicit user permission records with existing records in the database.
        /// </summary>
        /// <param name="userId">Unique Identifier of the user.</param>
        /// <param name="explicitAuthorizations">List of SpacesAuthorization containing explicit user records.</param>
        /// <param name="callback">The asynchronous callback method.</param>
        /// <param name="callerState">Info from Schedule Service.</param>
        /// <returns>Asynchronous get permissions result</returns>
        [SuppressMessage(
            "Microsoft.Naming",
            "CA1720:IdentifiersShouldNotContainTypeNames",
            MessageId = "object",
            Justification = "This is the expected name of the AsyncCallback delegate parameter.")]
        IAsyncResult BeginMergeExplicitRecords(
            int userId,
            List<SpacesAuthorization> explicitAuthorizations,
            AsyncCallback callback,
            object callerState);

        /// <summary>
        /// Called when the asynchronous call to merge explicit user records with existing records
        /// in the database has completed.
        /// </summary>
        /// <param name="asyncResult">Asynchronous merge explicit records call result</param>
        /// <returns>Empty result</returns>
        Nothing EndMergeExplicitRecords(IAsyncResult asyncResult);

        /// <summary>
        /// Asynchronously saves a new historical data license in the database
        /// </summary>
        /// <param name="statusDate">date when settings updated</param>
        /// <param name="status">adhoc/ongoing license status value</param>
        /// <param name="callback">The asynchronous callback method.</param>
        /// <param name="callerState">Info from Schedule Service.</param>
        /// <returns>Reporting data as an <see cref="IAsyncResult"/></returns>
        IAsyncResult BeginSaveHistoricalDataLicensePeriod(System.DateTime statusDate, bool status, AsyncCallback callback, object callerState);

        /// <summary>
        /// Retrieves a result from the asynchronous call to save historical data 
        /// </summary>
        /// <param name="asyncResult">The asynchronous result from Begin call</param>
        /// <returns>True if saved successfully</returns>
        bool EndSaveHistoricalDataLicensePeriod(IAsyncResult asyncResult);

        /// <summary>
        /// Asynchronously fetches the list of historical data license periods
        /// </summary>
        /// <param name="callback">The asynchronous callback method.</param>
        /// <param name="callerState">Info from Schedule Service.</param>
        /// <returns>list of historical data license periods as an <see cref="IAsyncResult"/></returns>
        IAsyncResult BeginGetHistoricalDataLicensePeriods(AsyncCallback callback, object callerState);

        /// <summary>
        /// Retrieves the list of historical data license periods
        /// </summary>
        /// <param name="asyncResult">The asynchronous result from Begin call</param>
        /// <returns>list of historical data license periods</returns>
        List<HistoricalDataLicensePeriodModel> EndGetHistoricalDataLicensePeriods(IAsyncResult asyncResult);
    }
}
