using System.Collections.Generic;

namespace SolreTra.Garvevex.SpacesAuthorization
{
    #region Interface ISpacesAuthorizationCommandFactory definition
    /// <summary>
    /// Command Factory used to create all data retrieval and persistence
    /// commands for the SpacesAuthorization
    /// </summary>
    public interface ISpacesAuthorizationCommandFactory
    {
        /// <summary>
        /// Creates the Spaces Authorization Command to retrieve all distinct 
        /// UserId list
        /// </summary>
        /// <returns>The Spaces Authorization Command</returns>
        ICommand<List<int>> CreateGetUserIdsCommand();

        /// <summary>
        /// Creates the Spaces Authorization Command to retrieve set of permissions
        /// </summary>
        /// <param name="userId">Unique identifier of user to get permissions</param>
        /// <returns>The Spaces Authorization Command</returns>
        ICommand<List<SpacesAuthorization>> CreateGetUserPermissionCommand(int userId);

        /// <summary>
        /// Creates the Spaces Authorization command to Merge explicit user records to the database
        /// </summary>
        /// <param name="userId">Unique identifier of the user to Add/Update Merge additions/updates for </param>
        /// <param name="explicitAuthorizations">List of additions/updates to merge</param>
        /// <returns>The Spaces Authorization Command</returns>
        ICommand<Nothing> CreateMergeExplicitRecordsCommand(
            int userId,
            List<SpacesAuthorization> explicitAuthorizations);

        /// <summary>
        /// Creates the Spaces Authorization command to save adhoc/ongoing  historical data license period to the database
        /// </summary>
        /// <param name="statusDate">date when settings updated</param>
        /// <param name="status">adhoc/ongoing license status value</param>
        /// <returns>The Spaces Authorization Command</returns>
        ICommand<bool> CreateSaveHistoricalDataLicensePeriodCommand(System.DateTime statusDate, bool status);

        /// <summary>
        /// Creates the Spaces Authorization Command to retrieve the historical data license periods
        /// </summary>
        /// <returns>The Spaces Authorization Command</returns>
        ICommand<List<HistoricalDataLicensePeriodModel>> CreateGetHistoricalDataLicensePeriodsCommand();
    }
    #endregion Interface ISpacesAuthorizationCommandFactory definition
}
