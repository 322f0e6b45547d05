namespace Evvedor.Service.NextGen.Api.Services
{
    public interface IValidator
    {
        /// <summary>
        /// Validate whether the device id matches this device.
        /// </summary>
        Task<bool> IsValidDeviceId(string deviceId);

        /// <summary>
        /// Validate whether the ip address matches this device.
        /// </summary>
        Task<bool> IsValidIpAddress(string IpAddress);

        /// <summary>
        /// Validate whether the clientId matches mlda-lite, and the namespace is correct.
        /// </summary>
        bool IsValidHeaders(string clientId, string headerNs);
    }
}
