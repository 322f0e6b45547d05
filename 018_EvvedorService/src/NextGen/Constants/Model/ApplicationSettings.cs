/*
 * Settings bag whose values are set once in the constructor and have only private setters, so
 * outside code can read them but not change them. Paths, base URL, port and the encryption setting
 * are nullable strings that get no parsing or checks here. IsRmsTraceLogEnabled is a real bool,
 * and RmsLogSource is the one string declared non-nullable.
 */
namespace Evvedor.Service.NextGen.Constants.Model
{
    public class ApplicationSettings
    {
        public ApplicationSettings( string? dataBaseFilePath, string? deviceIdFilePath, string? ipAddressFilePath, string? baseUrl, string? port, string? enableEncryption, bool isRmsTraceLogEnabled, string rmsLogSource )
        {
            this.DataBaseFilePath = dataBaseFilePath;
            this.DeviceIdFilePath = deviceIdFilePath;
            this.IpAddressFilePath = ipAddressFilePath;
            this.BaseUrl = baseUrl;
            this.Port = port;
            this.EnableEncryption = enableEncryption;
            this.IsRmsTraceLogEnabled = isRmsTraceLogEnabled;
            this.RmsLogSource = rmsLogSource;
        }

        public string? DataBaseFilePath { get; private set; }
        public string? DeviceIdFilePath { get; private set; }
        public string? IpAddressFilePath { get; private set; }

        public string? BaseUrl { get; private set; }

        public string? Port { get; private set; }

        public string? EnableEncryption { get; private set; }

        public bool IsRmsTraceLogEnabled { get; private set; }

        public string RmsLogSource { get; private set; }
    }
}
