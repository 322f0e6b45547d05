/*
 * Checks request values against stored or fixed values. A device id is compared to the content of
 * a file, and the first id seen is written there when the file is empty or cannot be read. An IP
 * address is compared to the content of a second file, and two Base64 header values are decoded
 * and compared to fixed strings. Each public check returns false instead of throwing on empty
 * input, I/O errors or bad encoding.
 */
using Microsoft.Extensions.Logging;
using Evvedor.Service.NextGen.Constants.Exceptions;
using Evvedor.Service.NextGen.Constants.Model;
using Evvedor.Service.NextGen.RmsLicenseManager.Models;
using System.Text;

namespace Evvedor.Service.NextGen.Api.Services
{
    public class CustomValidator : IValidator
    {
        private readonly ILogger<CustomValidator> _log;
        private readonly string _deviceIdFilePath;
        private readonly string _ipAddressFilePath;

        public CustomValidator(ApplicationSettings appSettings, ILoggerFactory loggerFactory)
        {
            // Both paths are checked here, so the read and write methods can use them without
            // their own checks.
            ArgumentException.ThrowIfNullOrEmpty(appSettings.DeviceIdFilePath, nameof(appSettings.DeviceIdFilePath));
            ArgumentException.ThrowIfNullOrEmpty(appSettings.IpAddressFilePath, nameof(appSettings.IpAddressFilePath));

            _deviceIdFilePath = appSettings.DeviceIdFilePath;
            _ipAddressFilePath = appSettings.IpAddressFilePath;
            // The logger factory may be null, so every log call in the class uses the
            // null-conditional form.
            _log = loggerFactory?.CreateLogger<CustomValidator>();
        }

        public async Task<bool> IsValidDeviceId(string deviceId)
        {
            _log?.LogInformation("Validate DeviceId");

            if (string.IsNullOrEmpty(deviceId))
            {
                return false;
            }

            try
            {
                // A missing or unreadable file comes back as an empty string, so it leads to the
                // write-and-store branch below.
                string fileContent = await ReadDeviceId();

                if (String.IsNullOrEmpty(fileContent))
                {
                    if (await WriteDeviceId(deviceId))
                    {
                        // The value is read back from the file after writing, so the comparison
                        // uses what was actually stored; if that read fails, the empty result
                        // cannot equal the non-empty id.
                        fileContent = await ReadDeviceId();
                    }
                    else
                    {
                        return false;
                    }
                }

                // The file is trimmed and the comparison ignores case, so a file holding "ABC"
                // plus a newline matches the id "abc".
                fileContent = fileContent.Trim().ReplaceLineEndings();
                return fileContent.Equals(deviceId, StringComparison.InvariantCultureIgnoreCase);
            }
            catch (Exception ex)
            {
                _log?.LogError(ex, "Error during IsValidDeviceId");
                return false;
            }
        }

        private async Task<string> ReadDeviceId()
        {
            _log?.LogInformation("Read DeviceId from " + _deviceIdFilePath);

            try
            {
                return await File.ReadAllTextAsync(_deviceIdFilePath, Encoding.UTF8);
            }
            catch (Exception ex)
            {
                _log?.LogError(ex, "Error during ReadDeviceId");
                return string.Empty;
            }
        }

        private async Task<bool> WriteDeviceId(string deviceId)
        {
            _log?.LogInformation("Write DeviceId:" + deviceId + " in " + _deviceIdFilePath);

            try
            {
                await File.WriteAllTextAsync(_deviceIdFilePath, deviceId, Encoding.UTF8);
                return true;
            }
            catch (Exception ex)
            {
                _log?.LogError(ex, "Error during WriteDeviceId");
                return false;
            }
        }

        public async Task<bool> IsValidIpAddress(string ipAddress)
        {
            if (string.IsNullOrEmpty(ipAddress))
            {
                return false;
            }

            try
            {
                string fileContent = await File.ReadAllTextAsync(_ipAddressFilePath, Encoding.UTF8);
                // This content is not trimmed, so the file must hold exactly the address,
                // differing only in letter case.
                return fileContent.Equals(ipAddress, StringComparison.InvariantCultureIgnoreCase);
            }
            catch (Exception ex)
            {
                _log?.LogError(ex, "Error during IsValidIpAddress");
                return false;
            }
        }

        public bool IsValidHeaders(string clientId, string headerNs)
        {
            _log?.LogInformation("Validating Header values");

            try
            {
                // Decode the Base64 encoded strings
                string decodedClientId = DecodeFromBase64(clientId);
                // Invalid Base64, or a null argument, throws here and is caught below, so the
                // method returns false.
                string decodedHeaderNs = DecodeFromBase64(headerNs);

                // Validate the decoded values
                if (decodedClientId.Equals("mlda-lite") &&
                    decodedHeaderNs.Equals("https://www.vendor.example/swm/softwareactivationmanager"))
                {
                    // Both decoded values must match exactly, including case.
                    return true;
                }

                _log?.LogInformation("clientId Or headerNs doesn't match.");
            }
            catch (Exception ex)
            {
                _log?.LogError(ex, "Error during IsValidHeaders");
            }

            return false;
        }

        private string DecodeFromBase64(string base64EncodedString)
        {
            byte[] bytes = Convert.FromBase64String(base64EncodedString);
            return Encoding.UTF8.GetString(bytes);
        }
    }
}
