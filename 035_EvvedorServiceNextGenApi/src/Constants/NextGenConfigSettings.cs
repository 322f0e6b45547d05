/*
 * Holds the configuration key paths the service reads. Most keys join the ApplicationSettings
 * section name and a setting name with a colon, which is the .NET configuration separator for
 * nested sections, so DataBaseFilePath resolves to "ApplicationSettings:DataBaseFilePath".
 */
namespace Evvedor.Service.NextGen.Api.Constants
{
    public static class NextGenConfigSettings
    {
        /// <summary>
        /// nameof yields the constant's own name, so renaming it changes the section prefix of
        /// every key below.
        /// </summary>
        private const string ApplicationSettings = nameof(ApplicationSettings);

        // Device configurations
        public const string DeviceIdFilePath = $"{ApplicationSettings}:" + nameof(DeviceIdFilePath);

        // LAN configurations
        public const string IpAddressFilePath = $"{ApplicationSettings}:" + nameof(IpAddressFilePath);

        // Certificate configurations
        public const string CertificateFileName = "FileName";
        /// <summary>
        /// These two certificate keys carry no section prefix, so they resolve relative to
        /// whichever configuration section they are read from.
        /// </summary>
        public const string CertificatePassword = "Password";

        // Server configurations
        public const string BaseUrl = $"{ApplicationSettings}:" + nameof(BaseUrl);
        public const string Port = $"{ApplicationSettings}:" + nameof(Port);
        public const string EnableEncryption = $"{ApplicationSettings}:" + nameof(EnableEncryption);

        // Database Path
        public const string DataBaseFilePath = $"{ApplicationSettings}:" + nameof(DataBaseFilePath);

        // RMS settings
        public const string IsRmsTraceLogEnabled = $"{ApplicationSettings}:" + nameof(IsRmsTraceLogEnabled);
        public const string RmsLogSource = $"{ApplicationSettings}:" + nameof(RmsLogSource);
    }
}
