using System.Collections.Generic;
using Evvedor.Ui.Model;
using Evvedor.Ui.ViewModel;

namespace Evvedor.Ui.Services
{
    /// <summary>
    /// Represents an instance that need an offline license activation.
    /// </summary>
    public interface IOfflineLicenseActivation
    {
        /// <summary>
        /// Offline license activation based from the <paramref name="licenseActivationRequest"/>.
        /// </summary>
        /// <param name="licenseActivationRequest"><see cref="IEnumerable{T}"/>A collection of license file contents.</param>
        void ActivateOffline(IEnumerable<string> licenseActivationRequest);

        /// <summary>
        /// Gets or sets the license file path validation message.
        /// </summary>
        string LicenseFilePathValidationMessage { get; set; }

        /// <summary>
        /// Gets or sets the license string validation message.
        /// </summary>
        string LicenseStringValidationMessage { get; set; }

        /// <summary>
        /// Validate both license files and string input.
        /// </summary>
        /// <param name="actionName">The action of the file.</param>
        /// <param name="fileContent">The content of the file.</param>
        /// <param name="SelectedOfflineOption">Selected option in offline activation.</param>
        /// <param name="LicenseFilesPath">Selected files path.</param>
        /// <param name="LicenseString">License String</param>
        /// <returns>The result of the files and string validation.</returns>
        bool ValidateInput(
            ActionType actionName,
            out IEnumerable<string> fileContent,
            OfflineOption SelectedOfflineOption,
            IEnumerable<string> LicenseFilesPath,
            string LicenseString);
    }
}
