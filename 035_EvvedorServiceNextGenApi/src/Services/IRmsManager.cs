using Evvedor.Service.NextGen.Api.Models;

namespace Evvedor.Service.NextGen.Api.Services
{
    public interface IRmsManager
    {
        /// <summary>
        /// To get the locking code
        /// </summary>
        string GetLockingCode();

        /// <summary>
        /// To update TCP connection count 
        /// </summary>
        public bool UpdateConnectedCount(UpdateConsumedCountRequest connectedCountRequest);

    }
}
