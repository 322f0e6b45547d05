/*
 * Validates offline license input, either selected files (.txt files or archives the extractor
 * accepts) or a pasted string, and then submits each accepted content to the license manager for
 * offline activation. ValidateInput runs first: it returns the accepted contents through its out
 * parameter, sets isMultipleActivation from the number of files read, and records rejected files
 * and contents in the instance's invalid-file and unsuccessful lists. ActivateOffline then sends
 * each content, adds one success entry per returned feature, or sends the failed request to
 * HandleException, which adds failure entries and logs. At the end, ActivationMessageHelper builds
 * the user-facing messages from these lists, so both calls are made on the same instance.
 */
using Newtonsoft.Json;
using Evvedor.Common.Dto.Services.DataContracts;
using Evvedor.Common.Dto.Services.ServiceContracts;
using Evvedor.Common.Logging;
using Evvedor.Common.Logging.Impl;
using Evvedor.Ui.Events;
using Evvedor.Ui.ExternalInterface.MLDA.Impl;
using Evvedor.Ui.Model;
using Evvedor.Ui.Properties;
using Evvedor.Ui.Utility;
using Evvedor.Ui.View;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace Evvedor.Ui.Services
{
    /// <summary>
    /// Offline license activation service.
    /// </summary>
    public class OfflineLicenseActivation : IOfflineLicenseActivation
    {
        private readonly ILicenseManager licenseManager;
        private readonly IArchiveExtractor archiveExtractor;
        /// <summary>
        /// Holds the success and unsuccessful lists together; it is replaced at the end of
        /// ActivateOffline and passed to BuildActivationMessage.
        /// </summary>
        private MultipleLicenseActivationState multipleLicenseActivationStates;
        /// <summary>
        /// Filled in ActivateOffline with one entry per feature in each successful response.
        /// </summary>
        private List<MultipleLicenseActivateResponse> successLicenseActivateResponses;
        /// <summary>
        /// Filled by ValidateContent for rejected content and by HandleException for requests the
        /// license manager rejected.
        /// </summary>
        private List<MultipleLicenseActivateResponse> unsuccessLicenseActivateResponses;
        /// <summary>
        /// Files refused by extension, plus the entries the archive extractor reports as invalid;
        /// reported separately through BuildActivationMessageForInvalidFileSelection.
        /// </summary>
        private List<MultipleLicenseActivateResponse> InvalidFileLicenseActivate;
        /// <summary>
        /// ValidateInput resets this to false. It becomes true when more than one file was read, or
        /// in ActivateOffline when one request returns more than one feature. ActivateOffline never
        /// sets it back to false.
        /// </summary>
        private bool isMultipleActivation;
        private ILogger LogWriter;
        private string dialogContent;
        private string featureName;
        private string featureVersion;
        private string baseProductName;
        private string baseProductVersion;
        /// <summary>
        /// Used only in the HandleException log lines.
        /// </summary>
        private string ActivationId;
        private LicensedQuantityCache licensedQuantityCache;
        /// <summary>
        /// Read once in the constructor and passed to the message builder with the activation
        /// results.
        /// </summary>
        private IDictionary<string, StackableQuantity> cacheData;

        /// <summary>
        /// Set by ValidateInput when the path selection is rejected, and cleared at the start of
        /// each call.
        /// </summary>
        public string LicenseFilePathValidationMessage { get; set; }

        /// <summary>
        /// Set by ValidateInput when the pasted string is rejected, and cleared at the start of
        /// each call.
        /// </summary>
        public string LicenseStringValidationMessage { get; set; }

        /// <summary>
        /// The feature and base product values are copied into every ActivateOfflineRequest. The
        /// activation ID appears only in failure logs.
        /// </summary>
        public OfflineLicenseActivation(string featureName, string featureVersion, string baseProductName, string baseProductVersion, string activationId)
        {
            this.licenseManager = new LicensingManager();
            this.LogWriter = Logger.Instance();
            this.featureName = featureName;
            this.featureVersion = featureVersion;
            this.baseProductName = baseProductName;
            this.baseProductVersion = baseProductVersion;
            this.ActivationId = activationId;
            this.licensedQuantityCache = LicensedQuantityCache.GetInstance();
            this.cacheData = licensedQuantityCache.GetLicensedQuantityCache();

            // Empty state to be populated with the successful activation responses.
            multipleLicenseActivationStates = new MultipleLicenseActivationState();
            successLicenseActivateResponses = new List<MultipleLicenseActivateResponse>();
            unsuccessLicenseActivateResponses = new List<MultipleLicenseActivateResponse>();
            InvalidFileLicenseActivate = new List<MultipleLicenseActivateResponse>();
            // The extractor shares this instance's logger.
            archiveExtractor = new ArchiveExtractor(LogWriter);
        }

        /// <summary>
        /// Call license manager to activate offline.
        /// </summary>
        /// <param name="licenseActivationRequest"></param>
        public void ActivateOffline(IEnumerable<string> licenseActivationRequest)
        {
            // The busy state is set once, before any request is sent.
            UiHelper.SetBusyState();
            foreach (var requestContent in licenseActivationRequest)
            {
                // Parsed outside the try so the catch block can see it. HandleException walks its
                // allFeatures array to name the features that failed.
                dynamic jsonString = JsonConvert.DeserializeObject(requestContent);
                try
                {
                    ActivateOfflineRequest request = new ActivateOfflineRequest
                    {
                        ActivationContent = requestContent,
                        FeatureVersion = featureVersion,
                        FeatureName = featureName,
                        BaseProductName = baseProductName,
                        BaseProductVersion = baseProductVersion,
                    };
                    // An exception here is caught below for this content only, and the loop
                    // continues with the next content.
                    var response = licenseManager.ActivateLicenseOffline(request);
                    // Example: one .txt file was read, so the flag is false, but its response
                    // lists two features; the flag turns true and every later success entry uses
                    // the list-dialog text. A single-feature response leaves the flag as it was.
                    isMultipleActivation = response.Response.Count() > 1 ? true : isMultipleActivation;
                    foreach (var responseObject in response.Response)
                    {
                        MultipleLicenseActivateResponse multipleLicenseActivateResponse = new MultipleLicenseActivateResponse()
                        {
                            FeatureName = responseObject.FeatureName,
                            FeatureVersion = responseObject.FeatureVersion,
                            DialogContent = isMultipleActivation ? Resource.SAM_GraceResponseListDialog_Success : Resource.SAM_Activation_SuccessfulMessage,
                            IsBackgroundLicense = responseObject.IsBackgroundLicense,
                            IsStackable = responseObject.IsStackable
                        };
                        successLicenseActivateResponses.Add(multipleLicenseActivateResponse);
                    }


                    // The event is raised at most once per request, when any entry asks for it. It
                    // carries the machine tag of the first entry, converted to a string.
                    if (response.Response.Any(x => x.UpdateMachineTagNotifier.Equals(true)))
                    {
                        SwmEventPublisher<object>.RaiseEvent("MachineTagEvent", this, new SwmEventArgs<object>(((object)response.Response.First().MachineTag).ToString()));
                    }
                }
                catch (Exception exception)
                {
                    HandleException(jsonString, baseProductName, exception.Message);
                }
            }

            // Snapshot of both result lists for the message builder. Invalid-file entries go
            // through their own builder below.
            multipleLicenseActivationStates = new MultipleLicenseActivationState() { successActivateResponse = successLicenseActivateResponses, unSuccessActivateResponse = unsuccessLicenseActivateResponses, };
            // The invalid-file message is built before the activation result message.
            BuildActivationMessageForInvalidFileSelection();
            BuildActivationMessage();
        }

        /// <summary>
        /// Validates the input for activation.
        /// </summary>
        /// <param name="actionName"></param>
        /// <returns></returns>
        public bool ValidateInput(ActionType actionName, out IEnumerable<string> fileContent, ViewModel.OfflineOption SelectedOfflineOption, IEnumerable<string> LicenseFilesPath,
        string LicenseString)
        {
            // Every false return leaves fileContent null. A true return can still carry an empty
            // list, for example when every selected file was rejected.
            fileContent = null;
            var fileContentList = new List<string>();
            isMultipleActivation = false;
            int ValidFileCount = 0;
            LicenseFilePathValidationMessage = string.Empty;
            LicenseStringValidationMessage = string.Empty;
            if (SelectedOfflineOption == ViewModel.OfflineOption.LicenseFile)
            {
                // A null selection is treated as a blank path.
                if (LicenseFilesPath == null)
                {
                    LicenseFilePathValidationMessage = Resource.SAM_ValidationMsgFilePathBlank;
                    return false;
                }

                // The first selected path must exist, otherwise the whole selection is rejected
                // with the invalid-path message.
                if (!File.Exists(LicenseFilesPath.ToArray()[0]))
                {
                    LicenseFilePathValidationMessage = Resource.SAM_ValidationMsgFilePathInvalid;
                    return false;
                }

                try
                {
                    var validContentList = new List<string>();
                    foreach (var filePath in LicenseFilesPath)
                    {
                        // Lowercased so that ".TXT" matches ".txt" and the extractor's extension
                        // list.
                        string extension = Path.GetExtension(filePath).ToLower();

                        if (extension == ".txt")
                        {
                            string licenseContent = archiveExtractor.ReadLicenseFile(filePath);
                            ValidateContent(licenseContent, actionName, filePath, out validContentList);
                            fileContentList.AddRange(validContentList);
                            // The count grows for each file read, even when ValidateContent
                            // rejects its content.
                            ValidFileCount++;
                        }
                        else if (archiveExtractor.ValidExtensions.Contains(extension))
                        {
                            // Each extracted entry is validated as its own license content. The
                            // extractor's own invalid entries are copied into this instance's
                            // list.
                            var files = archiveExtractor.ExtractAndListFiles(filePath, false);
                            InvalidFileLicenseActivate.AddRange(archiveExtractor.InvalidFileLicenseActivate);

                            foreach (var file in files)
                            {
                                ValidateContent(file, actionName, filePath, out validContentList);
                                fileContentList.AddRange(validContentList);
                                // Example: an archive with three entries adds three to the count,
                                // which makes the activation a multiple one.
                                ValidFileCount++;
                            }
                        }
                        else if (!archiveExtractor.ValidExtensions.Contains(extension))
                        {
                            MultipleLicenseActivateResponse multipleLicenseActivateResponse = new MultipleLicenseActivateResponse()
                            {
                                FeatureName = Path.GetFileName(filePath),
                                FeatureVersion = string.Empty,
                                DialogContent = string.Format(Resource.SAM_ValidationMsgInvalidActivationFileExtension, extension),
                            };
                            InvalidFileLicenseActivate.Add(multipleLicenseActivateResponse);
                            LogWriter.Error("OfflineLicensingDialogViewModel.ActivateOffline", string.Format(Resource.SAM_ValidationMsgInvalidActivationFileExtension, extension), nameof(licenseManager.ActivateLicenseOffline));
                        }
                    }

                    // Example: one .txt gives 1, so false. One .txt plus an archive with two
                    // entries gives 3, so true.
                    isMultipleActivation = ValidFileCount > 1;
                }
                catch (Exception exception)
                {
                    // Any exception while reading or extracting aborts the whole selection. The
                    // user sees an error dialog whose title and text depend on whether this is an
                    // activation or a deactivation, and the method returns false.
                    LogWriter.Trace("OfflineLicensingDialogViewModel.ValidateInput", exception.Message);
                    string dialogContent = actionName.Equals(ActionType.ActivateNew) ? Resource.SAM_ValidationMsgActivateionFileReadError : Resource.SAM_ValidationMsgDeactivationFileReadError;
                    var notificationDialog = new NotificationDialog(actionName.Equals(ActionType.ActivateNew) ? Resource.SAM_WindowTitleForActivationError : Resource.SAM_OnlineDeactivationNotificationDialogTitle, dialogContent, UiHelper.DialogType.Error);
                    notificationDialog.ShowMessage();
                    return false;
                }
            }
            else if (SelectedOfflineOption == ViewModel.OfflineOption.LicenseString)
            {
                if (string.IsNullOrWhiteSpace(LicenseString))
                {
                    LicenseStringValidationMessage = Resource.SAM_ValidationMsgStringBlank;
                    return false;
                }
                else if (LicenseString.Trim().Length < 150 ||
                LicenseString.Trim().Length > (actionName.Equals(ActionType.ActivateNew) ? 5000 : 15000))
                {
                    LicenseStringValidationMessage = Resource.SAM_ValidationMsgStringInvalid;
                    return false;
                }

                // The trimmed string is the only content. isMultipleActivation stays false on this
                // path.
                fileContentList.Add(LicenseString.Trim());
            }

            fileContent = fileContentList.AsEnumerable();
            return true;
        }
        /// <summary>
        /// Validates the license content.
        /// </summary>
        /// <param name="content">license content.</param>
        /// <param name="actionName">activation/deactivation</param>
        /// <param name="filePath">license file path selected or license file path extracted.</param>
        /// <returns>fileContent - upon validation, it returns set of license content that can be processed further.</returns>
        private void ValidateContent(string content, ActionType actionName, string filePath, out List<string> fileContent)
        {
            // A new list on each call, so the caller's AddRange adds at most one item.
            fileContent = new List<string>();
            try
            {
                // Content that is not JSON throws here and goes to the catch block. There the file
                // path stands in for the unknown feature name.
                dynamic jsonString = JsonConvert.DeserializeObject(content);
                // The same length bounds as the pasted string. Valid JSON outside the bounds is
                // rejected feature by feature, using the name and version of each allFeatures
                // entry.
                if (string.IsNullOrEmpty(content) || content.Trim().Length < 150 ||
                    content.Trim().Length > (actionName.Equals(ActionType.ActivateNew) ? 5000 : 15000))
                {
                    string dialogContent = actionName.Equals(ActionType.ActivateNew) ? Resource.SAM_ValidationMsgActivateionFileReadError : Resource.SAM_ValidationMsgInvalidDectivationFileContent;
                    foreach (var item in jsonString.allFeatures)
                    {
                        MultipleLicenseActivateResponse multipleLicenseActivateResponse = new MultipleLicenseActivateResponse()
                        {
                            FeatureName = Convert.ToString(item.name),
                            FeatureVersion = Convert.ToString(item.version),
                            DialogContent = dialogContent
                        };
                        unsuccessLicenseActivateResponses.Add(multipleLicenseActivateResponse);
                    }

                    // Logged once per rejected content, not once per feature.
                    LogWriter.Error("OfflineLicensingDialogViewModel.ActivateOffline", dialogContent, nameof(licenseManager.ActivateLicenseOffline));
                }
                else
                {
                    // Only content that parses and fits the bounds is passed on for activation.
                    fileContent.Add(content);
                }
            }
            catch (Exception)
            {
                // Unparsable content gives a single entry named after the file's name, with an
                // empty version.
                string dialogContent = actionName.Equals(ActionType.ActivateNew) ? Resource.SAM_ValidationMsgActivateionFileReadError : Resource.SAM_ValidationMsgInvalidDectivationFileContent;
                MultipleLicenseActivateResponse multipleLicenseActivateResponse = new MultipleLicenseActivateResponse()
                {
                    FeatureName = Path.GetFileName(filePath),
                    FeatureVersion = string.Empty,
                    DialogContent = dialogContent
                };
                unsuccessLicenseActivateResponses.Add(multipleLicenseActivateResponse);
            }
        }

        /// <summary>
        /// Build the dialog content with the response from Evvedor.
        /// </summary>
        private void BuildActivationMessage()
        {
            // A new helper is used for each build. It receives the result snapshot, the licensed
            // quantity cache and the multiple-activation flag.
            ActivationMessageHelper activationMessageHelper = new ActivationMessageHelper();
            activationMessageHelper.BuildMultipleActivationMessage(multipleLicenseActivationStates, cacheData, isMultipleActivation);
        }

        /// <summary>
        /// Build the dialog content with the invalid file.
        /// </summary>
        private void BuildActivationMessageForInvalidFileSelection()
        {
            ActivationMessageHelper activationMessageHelper = new ActivationMessageHelper();
            // The flag decides between the single and the multiple form of the invalid-file
            // message.
            activationMessageHelper.BuildMessageForInvalidFileSelection(InvalidFileLicenseActivate, isMultipleActivation);
        }

        /// <summary>
        /// The exception message is treated as a response code. It selects both the user text and
        /// the log text.
        /// </summary>
        private void HandleException(dynamic jsonString, string baseProductName, string exceptionMessage)
        {
            // One unsuccessful entry per feature named in the failed request. UserNotification
            // supplies the text for the code, and the base product name is filled in.
            foreach (var item in jsonString.allFeatures)
            {
                MultipleLicenseActivateResponse multipleLicenseActivateResponse = new MultipleLicenseActivateResponse()
                {
                    FeatureName = Convert.ToString(item.name),
                    FeatureVersion = Convert.ToString(item.version),
                    DialogContent = string.Format(UserNotification.GetNotification(exceptionMessage, isMultipleActivation), baseProductName),
                };
                unsuccessLicenseActivateResponses.Add(multipleLicenseActivateResponse);
            }

            // System ID and machine tag are fetched only for the log lines below, each through a
            // new LicensingManager.
            var machineID = new LicensingManager().GetSystemId().SystemId;
            var machineTag = new LicensingManager().GetMachineTag(new GetMachineTagRequest()).MachineTag;

            // Codes 105 and 106 log only the code and method name. All other codes also log the
            // activation ID, system ID, machine tag and feature.
            if (exceptionMessage.Equals("105"))
            {
                LogWriter.Info("OfflineLicensingDialogViewModel.ActivateOffline", "Exception occurred on CLC call, response code {0} received for {1}.", exceptionMessage, nameof(licenseManager.ActivateLicenseOffline));
            }
            else if (exceptionMessage == "106")
            {
                LogWriter.Info("OfflineLicensingDialogViewModel.ActivateOffline", "Exception occurred on CLC call, response code {0} received for {1}. Info: Uploaded file is not a license activation file or is corrupt. Please upload valid license activation file.", exceptionMessage, nameof(licenseManager.ActivateLicenseOffline));
            }
            else if (exceptionMessage == "108")
            {

                // The placeholders are out of order: {5} and {6} are the code and method name,
                // while {0} to {4} are the identity values that follow them.
                LogWriter.Info("OfflineLicensingDialogViewModel.ActivateOffline", "Exception occurred on CLC call, response code {5} received for {6}. Info: {0} : {1} : {2} : {3} : {4} : Feature Name or Version is Mismatched.", ActivationId, machineID, machineTag, featureName, featureVersion, exceptionMessage, nameof(licenseManager.ActivateLicenseOffline));
            }
            else if (exceptionMessage == "107" || exceptionMessage == "101")
            {
                LogWriter.Info("OfflineLicensingDialogViewModel.ActivateOffline", "Exception occurred on CLC call, response code {5} received for {6}. Info: {0} : {1} : {2} : {3} : {4} : The license activation file for different System ID. Please ensure that you are activating the license on the correct machine.", ActivationId, machineID, machineTag, featureName, featureVersion, exceptionMessage, nameof(licenseManager.ActivateLicenseOffline));
            }
            else
            {
                // Any code not listed above falls through to this generic technical-error log.
                LogWriter.Info("OfflineLicensingDialogViewModel.ActivateOffline", "Exception occurred on CLC call, response code {5} received for {6}. Info: {0} : {1} : {2} : {3} : {4} : Activation failed due to some technical error. Please contact support team for resolution.", ActivationId, machineID, machineTag, featureName, featureVersion, exceptionMessage, nameof(licenseManager.ActivateLicenseOffline));
            }
        }
    }
}
