/*
 * Wraps two services: an RMS core that yields the machine locking code, and a data access store
 * that records connected counts. Each method handles its own setup and teardown: GetLockingCode
 * cleans up the RMS core after every call, and UpdateConnectedCount opens and closes the store
 * around each update. RMS errors while reading the locking code give an empty string, but other
 * errors are thrown again. Any failure while updating the count is logged and reported as false.
 */
using Microsoft.Extensions.Logging;
using Evvedor.Service.LicenseStore;
using Evvedor.Service.NextGen.Api.Models;
using Evvedor.Service.NextGen.Constants.Model;
using SentinelRMSCore;
using SentinelRMSCore.RMSException;
using SentinelRMSCore.Structs;
using System.Text;

namespace Evvedor.Service.NextGen.Api.Services
{
    public class RmsManager : IRmsManager
    {
        private readonly ILogger<RmsManager> _log;
        private readonly RMSDKCore _rmsCore;
        private readonly string _dbFilePath;
        private readonly IDataAccess _dataAccess;

        public RmsManager(RMSDKCore rmsCore, IDataAccess dataAccess, ApplicationSettings appSettings, ILoggerFactory loggerFactory)
        {
            ArgumentNullException.ThrowIfNull(rmsCore, nameof(rmsCore));
            ArgumentNullException.ThrowIfNull(dataAccess, nameof(dataAccess));
            ArgumentNullException.ThrowIfNull(appSettings, nameof(appSettings));

            _rmsCore = rmsCore;
            // For example, a DataBaseFilePath of "/data" gives "/data/Svc/lservrc" on a Unix-style
            // file system.
            _dbFilePath = Path.Combine(appSettings.DataBaseFilePath, "Svc", "lservrc");
            _log = loggerFactory?.CreateLogger<RmsManager>();
            _dataAccess = dataAccess;
        }

        public string GetLockingCode()
        {
            try
            {
                _log?.LogInformation(nameof(GetLockingCode));

                UInt32 licPriority = 8196;
                // buffSize starts equal to licPriority and is passed by reference, so the RMS call
                // may change it.
                UInt32 buffSize = licPriority;

                // Call external code to generate Locking Code
                var lockCodeStrBuilder = new StringBuilder(50);
                // The machine id struct is initialised by the RMS core before it is filled in,
                // then converted into the locking code text.
                var machId = default(VLSmachineID);
                _rmsCore.VLSinitMachineID(ref machId);

                _rmsCore.VLSgetMachineID(licPriority, ref machId, ref buffSize);
                _rmsCore.VLSmachineIDToLockCodeEx(ref machId, licPriority, ref lockCodeStrBuilder);

                return lockCodeStrBuilder.ToString();
            }
            catch (RMSLicenseCoreException ex)
            {
                _log?.LogError(ex, $"Error response from RMS, ErrorCode = {ex.getErrorCode()}, ErrorMessage = {ex.getErrorMessage()}, during {nameof(GetLockingCode)}.");
                // A failure reported by RMS gives an empty string, so callers must treat an empty
                // result as no code.
                return string.Empty;
            }
            catch (Exception ex)
            {
                _log?.LogError(ex, $"Error during {nameof(GetLockingCode)}.");
                throw;
            }
            finally
            {
                // Cleanup runs after success and after both error paths, once the return value has
                // been computed.
                Cleanup();
            }
        }

        public bool UpdateConnectedCount(UpdateConsumedCountRequest connectedCountRequest)
        {
            bool consumedCountRsp = false;

            _log?.LogInformation($"Checking {nameof(UpdateConnectedCount)} for FeatureName = {connectedCountRequest.FeatureName}, FeatureVersion = {connectedCountRequest.FeatureVersion}.");

            try
            {
                // Open Db
                _dataAccess.OpenDb();
                // The store is opened just before the update, and the finally block closes it even
                // when opening or updating throws.
                consumedCountRsp = _dataAccess.UpdateConnectedCount(connectedCountRequest.FeatureName, connectedCountRequest.FeatureVersion, connectedCountRequest.ConnectedCount);
            }
            catch (Exception ex)
            {
                _log?.LogError(ex, $"Error during {nameof(UpdateConnectedCount)}.");
            }
            finally
            {
                // Close Db
                _dataAccess.CloseDb();
            }

            // The result is false when an exception occurred or when the store itself returned
            // false.
            return consumedCountRsp;
        }

        private void Cleanup()
        {
            _log?.LogInformation("Cleanup RMSCore");
            // The constructor rejects a null core, so the null check here only matters if that
            // changes.
            _rmsCore?.VLScleanup();
        }
    }
}
