/*
 * Backs a dialog that lists every license the licensing manager reports, grouped by base product.
 * Each product's licenses are split into active, expired and deactivated rows, and the user can
 * export them all to CSV or save the release content of a deactivated license to a text file. The
 * constructor fetches the data from LicensingManager once and keeps the raw DTOs in
 * LicenseDetails. It then maps them into the bindable Licenses collection, using the caller's
 * inventories to choose which rows are highlighted. Commands act on that shared state until the
 * window-closing command clears it.
 */
using CredentialManagement;
using Microsoft.Win32;
using Evvedor.Ui.AdornDecorator;
using Evvedor.Ui.Common;
using Evvedor.Ui.ExternalInterface.MLDA;
using Evvedor.Ui.ExternalInterface.MLDA.Impl;
using Evvedor.Ui.Model;
using Evvedor.Ui.Properties;
using Evvedor.Ui.Utility;
using Evvedor.Ui.View;
using Evvedor.Ui.ViewModel;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows.Input;

namespace Evvedor.Ui.ViewModel
{
    internal class LicenseDetailsDialogViewModel : ViewModelBase
    {
        /// <summary>
        /// Created in the constructor and used for both service calls: the full license list and
        /// the release content of a revoked license.
        /// </summary>
        private readonly LicensingManager licensingManager;
        private ObservableCollection<LicenseViewDetails> licenses;
        /// <summary>
        /// Inventories supplied by the caller. They are read only when highlight flags are computed
        /// in GetLicenses, and WindowClosingEvent sets them to null.
        /// </summary>
        private IEnumerable<LicenseInventory> licenseInventories;
        private LicenseViewDetails selectedFeature;

        /// <summary>
        /// Order matters here: licenseInventories and LicenseDetails must both be set before
        /// GetLicenses runs, because its projections read both and are evaluated at once through
        /// ToList. The empty collection from the earlier line is then replaced by the mapped one.
        /// </summary>
        public LicenseDetailsDialogViewModel(IEnumerable<LicenseInventory> licenseInventories)
        {
            InitializeBaseCommand();
            licensingManager = new LicensingManager();
            licenses = new ObservableCollection<LicenseViewDetails>();
            this.licenseInventories = licenseInventories;
            LicenseDetails = GetAllLicenseDetails();
            licenses = GetLicenses();
        }

        #region public properties

        public string DialogOpenTime
        {
            get
            {
                // Built on every read, so each binding refresh shows the current time rather than
                // the time the dialog was created.
                return string.Format(Resource.SAM_LicenseDetailsOpenTime, TranslationSource.Instance[UiHelper.FormatDateTime(DateTime.Now)].ToString(TranslationSource.Instance.CurrentCulture));
            }
        }

        /// <summary>
        /// Must be assigned by the owning view before CloseDialogBoxCommand runs, because
        /// CloseDeactivationDialog invokes it without a null check.
        /// </summary>
        public Action CloseDialogBox { get; set; }

        public ObservableCollection<LicenseViewDetails> Licenses
        {
            get { return licenses; }
            set
            {
                licenses = value;
                OnPropertyChanged("FeatureProperties");
            }
        }

        public LicenseViewDetails SelectedFeature
        {
            get { return selectedFeature; }
            set
            {
                selectedFeature = value;
                OnPropertyChanged(nameof(SelectedFeature));
            }
        }

        public ICommand CloseDialogBoxCommand { get; private set; }

        public ICommand ExportLicenseDetailsCommand { get; private set; }

        public ICommand ExpandAllDataGridRowDetailsCommnad { get; private set; }

        public ICommand CollapseAllDataGridRowDetailsCommnad { get; private set; }

        public ICommand DownloadReleaseFileCommand { get; private set; }

        public ICommand WindowClosing { get; set; }

        #endregion

        #region private properties

        /// <summary>
        /// Raw DTOs from the service. The grid rows are derived from them, and the CSV export reads
        /// them again directly rather than the view rows.
        /// </summary>
        private IEnumerable<Evvedor.Common.Dto.Services.DataContracts.LicenseDetails> LicenseDetails { get; set; }

        /// <summary>
        /// The CSV header has 17 comma-joined localized captions. The data rows come from
        /// LicenseDetailsExportModel.ToCsv, so a column added here needs a matching value in each
        /// row.
        /// </summary>
        private string ExportFileHeader
        {
            get
            {
                return Resource.SAM_DataGridHeaderForProduct + "," +
                        Resource.SAM_DataGridHeader_Feature + "," +
                        Resource.SAM_DataGridHeader_OrderRequest + "," +
                        Resource.SAM_DataGridHeader_ProductCode + "," +
                        Resource.SAM_DataGridHeader_Group + "," +
                        Resource.SAM_DataGridHeader_GroupItemIndex + "," +
                        Resource.SAM_DataGridHeaderForLicenseType + "," +
                        Resource.SAM_DataGridHeader_ProductKey + "," +
                        Resource.SAM_DataGridHeader_Source + "," +
                        Resource.SAM_DataGridHeader_ActivationDate + "," +
                        Resource.SAM_DataGridHeader_ActivationMethod + "," +
                        Resource.SAM_DataGridHeader_DeactivationDate + "," +
                        Resource.SAM_DataGridHeader_DeactivationMethod + "," +
                        Resource.SAM_DataGridHeader_ExpirationDate + "," +
                        Resource.SAM_DataGridHeader_AID + "," +
                        Resource.SAM_DataGridHeader_RID + "," +
                        Resource.SAM_DataGridHeader_EnvironmentId;
            }
        }

        #endregion

        #region private methods

        private void InitializeBaseCommand()
        {
            CloseDialogBoxCommand = new BaseCommand(CloseDeactivationDialog);
            ExportLicenseDetailsCommand = new BaseCommand(ExportLicenseDetails);
            ExpandAllDataGridRowDetailsCommnad = new BaseCommand(ExpandAllDataGridRowDetails);
            CollapseAllDataGridRowDetailsCommnad = new BaseCommand(CollapseAllDataGridRowDetails);
            DownloadReleaseFileCommand = new BaseCommand(DownloadReleaseFile);
            WindowClosing = new BaseCommand(WindowClosingEvent);
        }

        /// <summary>
        /// Maps each license DTO into one grid row with three child collections. A null or empty
        /// LicenseDetails, for example after a failed service call, gives an empty collection and
        /// no rows.
        /// </summary>
        private ObservableCollection<LicenseViewDetails> GetLicenses()
        {
            var licensesList = new List<LicenseViewDetails>();
            if (LicenseDetails != null && LicenseDetails.Any())
            {
                licensesList.AddRange(LicenseDetails.Select((licDetails) =>
                {
                    return new LicenseViewDetails
                    {
                        ProductName = string.IsNullOrWhiteSpace(licDetails.BaseProductDisplayName) ? licDetails.BaseProductName : licDetails.BaseProductDisplayName,
                        Sku = licDetails.ProductSku,
                        Status = licDetails.ActiveLicenses.Count() > 0 ? Evvedor.Ui.Properties.Resource.Licensed : Evvedor.Ui.Properties.Resource.Unlicensed,
                        LicenseType = (licDetails.LicenseType != null) ? TranslationSource.Instance[licDetails.LicenseType] : string.Empty,
                        ActiveLicenses = new ObservableCollection<ActiveLicenseViewDetails>(licDetails.ActiveLicenses.Select((activeLicense) =>
                        {
                            return new ActiveLicenseViewDetails
                            {
                                LicenseType = TranslationSource.Instance[activeLicense.LicenseType],
                                ActivatedOn = TranslationSource.Instance[UiHelper.FormatActionDate(activeLicense.ActivatedOn, true)],
                                ActivationDateTime = TranslationSource.Instance[UiHelper.FormatActionDateTime(activeLicense.ActivatedOn)],
                                ActivationMethod = TranslationSource.Instance[activeLicense.ActivationMethod],
                                ExpiredOn = TranslationSource.Instance[UiHelper.FormatActionDate(activeLicense.ExpiredOn, true)],
                                ExpiredDateTime = TranslationSource.Instance[UiHelper.FormatActionDateTime(activeLicense.ExpiredOn)],
                                ProductKey = activeLicense.ProductKey.Any() ? activeLicense.ProductKey.PadRight(11, '*') : string.Empty,
                                AomsOrderNumber = string.IsNullOrEmpty(activeLicense.AomsOrderNumber) ? Resource.Sam_NA_TextMessage : activeLicense.AomsOrderNumber,
                                Sku = activeLicense.SKU,
                                IsLicenseHighlighted = licenseInventories.Any(li => {
                                    // An active row is highlighted when any supplied inventory has
                                    // the same base product name and a feature with this row's
                                    // activation id.
                                    return li.BaseProductName == licDetails.BaseProductName && li.FeatureInventories.Any(feat => feat.ActivationId == activeLicense.ActivationId);
                                }),
                                Features = stringifyFeatures(activeLicense.lstFeatures)
                            };
                        }).ToList()),
                        Features = new ObservableCollection<FeatureInventory>(licDetails.FeatureDetails.Select((features) =>
                        {
                            return new FeatureInventory
                            {
                                FeatureName = features.Name,
                                FeatureVersion = features.Version,
                                FeatureDescription = features.Description
                            };
                        }).ToList()),
                        ExpiredLicenses = new ObservableCollection<ExpiredLicenseViewDetails>(licDetails.ExpiredLicenses.OrderByDescending(l => UiHelper.ConvertFromUnixTimestamp(UiHelper.ConvertToDouble(l.ExpiredOn))).Select((expiredLicense) =>
                        {
                            return new ExpiredLicenseViewDetails
                            {
                                LicenseType = TranslationSource.Instance[expiredLicense.LicenseType],
                                ActivatedOn = TranslationSource.Instance[UiHelper.FormatActionDate(expiredLicense.ActivatedOn, true)],
                                ActivationDateTime = TranslationSource.Instance[UiHelper.FormatActionDateTime(expiredLicense.ActivatedOn)],
                                ActivationMethod = TranslationSource.Instance[expiredLicense.ActivationMethod],
                                ExpiredOn = TranslationSource.Instance[UiHelper.FormatActionDate(expiredLicense.ExpiredOn, true)],
                                ExpiredDateTime = TranslationSource.Instance[UiHelper.FormatActionDateTime(expiredLicense.ExpiredOn)],
                                ProductKey = expiredLicense.ProductKey.Any() ? expiredLicense.ProductKey.PadRight(11, '*') : string.Empty,
                                AomsOrderNumber = string.IsNullOrEmpty(expiredLicense.AomsOrderNumber) ? Resource.Sam_NA_TextMessage : expiredLicense.AomsOrderNumber,
                                Sku = expiredLicense.SKU,
                                IsLicenseHighlighted = licenseInventories.Any(li => {
                                    if (li.BaseProductName == licDetails.BaseProductName)
                                    {
                                        // An expired row needs more than a matching product and
                                        // activation id. Its expiry date, formatted as a date
                                        // only, must also equal the inventory's Expires date
                                        // formatted the same way. A match on id with a different
                                        // expiry day is not highlighted.
                                        return li.FeatureInventories.Any(feat => feat.ActivationId == expiredLicense.ActivationId) ? UiHelper.FormatActionDate(expiredLicense.ExpiredOn, true) == UiHelper.FormatActionDate(li.Expires, true) : false;
                                    }
                                    return false;
                                }),
                                Features = stringifyFeatures(expiredLicense.lstFeatures)
                            };
                        }).ToList()),
                        DeactivatedLicenses = new ObservableCollection<DeactivatedLicenseViewDetails>(licDetails.DeactivatedLicenses.OrderByDescending(l => UiHelper.ConvertFromUnixTimestamp(UiHelper.ConvertToDouble(l.DeactivatedOn))).Select((deactivateLicense) =>
                        {
                            return new DeactivatedLicenseViewDetails
                            {
                                LicenseType = TranslationSource.Instance[deactivateLicense.LicenseType],
                                ActivatedOn = TranslationSource.Instance[UiHelper.FormatActionDate(deactivateLicense.ActivatedOn, true)],
                                ActivationDateTime = TranslationSource.Instance[UiHelper.FormatActionDateTime(deactivateLicense.ActivatedOn)],
                                DeactivatedOn = TranslationSource.Instance[UiHelper.FormatActionDate(deactivateLicense.DeactivatedOn, true)],
                                DeactivationDateTime = TranslationSource.Instance[UiHelper.FormatActionDateTime(deactivateLicense.DeactivatedOn)],
                                IsOfflineDeactivation = deactivateLicense.DeactivateMethod.Equals("Offline"),
                                DeactivationMethod = TranslationSource.Instance[deactivateLicense.DeactivateMethod],
                                ProductKey = deactivateLicense.ProductKey.Any() ? deactivateLicense.ProductKey.PadRight(11, '*') : string.Empty,
                                AomsOrderNumber = string.IsNullOrEmpty(deactivateLicense.AomsOrderNumber) ? Resource.Sam_NA_TextMessage : deactivateLicense.AomsOrderNumber,
                                Sku = deactivateLicense.SKU,
                                RevokeId = deactivateLicense.RevocationId,
                                Features = stringifyFeatures(deactivateLicense.lstFeatures)
                            };
                        }).ToList())
                    };
                }).ToList());

            }
            return new ObservableCollection<LicenseViewDetails>(licensesList);
        }

        /// <summary>
        /// Returns the entry with the given activation id, searching active licenses first and then
        /// expired ones. It returns null for a null DTO, a blank id, or no match in either list.
        /// </summary>
        private Evvedor.Common.Dto.Services.DataContracts.ActiveLicenseDetails GetTopLicenseDetails(Evvedor.Common.Dto.Services.DataContracts.LicenseDetails licenseDetails, string activationId)
        {
            if (licenseDetails == null || string.IsNullOrWhiteSpace(activationId))
                return null;

            Evvedor.Common.Dto.Services.DataContracts.ActiveLicenseDetails licInfo = licenseDetails.ActiveLicenses.FirstOrDefault(l => l.ActivationId.Equals(activationId));
            if (licInfo == null)
                licInfo = licenseDetails.ExpiredLicenses.FirstOrDefault(l => l.ActivationId.Equals(activationId));

            return licInfo;
        }

        /// <summary>
        /// Starts with an empty list so that a failed call still yields a non-null result. On any
        /// exception it logs the message, shows an error dialog and returns that empty list, so the
        /// dialog opens with no rows.
        /// </summary>
        private IEnumerable<Evvedor.Common.Dto.Services.DataContracts.LicenseDetails> GetAllLicenseDetails()
        {
            IEnumerable<Evvedor.Common.Dto.Services.DataContracts.LicenseDetails> result = new List<Evvedor.Common.Dto.Services.DataContracts.LicenseDetails>();
            try
            {
                result = licensingManager.GetAllLicenseDetails();
            }
            catch (Exception ex)
            {
                LogWriter.Info("LicenseDetailsDialogViewModel.GetAllLicenseDetails", "Exception occurred on CLC call, response code {0} received for {1}.", new object[] { ex.Message, "GetAllLicenseDetails" });
                NotificationDialog window = new NotificationDialog(Resource.SAM_WindowTitleForGenericError, UserNotification.GetNotification(ex.Message, false), UiHelper.DialogType.Error);
                window.ShowMessage();
            }
            return result;
        }

        /// <summary>
        /// Returns the release content for the given revocation id. On any exception it logs, shows
        /// an error dialog and returns an empty string, which DownloadReleaseFile treats as
        /// "nothing to save".
        /// </summary>
        private string GetLicenseReleaseContent(string revokeId)
        {
            string result = string.Empty;

            try
            {
                result = licensingManager.GetLicenseReleaseContent(new Evvedor.Common.Dto.Services.DataContracts.GetLicenseReleaseContentRequest
                {
                    RevokeId = revokeId
                }).LicenseReleaseContent;
            }
            catch (Exception ex)
            {
                LogWriter.Info("LicenseDetailsDialogViewModel.GetAllLicenseDetails", "Exception occurred on CLC call, response code {0} received for {1}.", new object[] { ex.Message, "GetAllLicenseDetails" });
                NotificationDialog window = new NotificationDialog(Resource.SAM_WindowTitleForGenericError, UserNotification.GetNotification(ex.Message, false), UiHelper.DialogType.Error);
                window.ShowMessage();
            }
            return result;
        }

        #endregion

        #region command methods


        /// <summary>
        /// Closes the view through the supplied delegate, then removes the disabled overlay from
        /// the window underneath.
        /// </summary>
        private void CloseDeactivationDialog(object sender)
        {
            CloseDialogBox();
            AdornSetter.RemoveDisabledLook();
        }

        /// <summary>
        /// Sets IsExpanded on every product row so the grid shows all row details. It does nothing
        /// when the rows were cleared on closing or the list is empty.
        /// </summary>
        private void ExpandAllDataGridRowDetails(object sender)
        {
            if (licenses == null || !(licenses.Any()))
                return;

            foreach (var license in licenses)
            {
                license.IsExpanded = true;
            }
        }

        /// <summary>
        /// The reverse of the expand command, with the same guard against a cleared or empty list.
        /// </summary>
        private void CollapseAllDataGridRowDetails(object sender)
        {
            if (licenses == null || !(licenses.Any()))
                return;

            foreach (var license in licenses)
            {
                license.IsExpanded = false;
            }
        }

        /// <summary>
        /// The command parameter must be a DeactivatedLicenseViewDetails. Any other value fails the
        /// cast, and the last catch reports that as a failed file creation. The file name uses the
        /// product of SelectedFeature, so a row must be selected.
        /// </summary>
        private void DownloadReleaseFile(object sender)
        {
            try
            {
                UiHelper.SetBusyState();
                AdornSetter.ApplyDisabledLook();
                var deactivatedLicense = (DeactivatedLicenseViewDetails)sender;
                var licensereleaseContent = GetLicenseReleaseContent(deactivatedLicense.RevokeId);
                // A blank response, including the empty string returned after a service error,
                // skips the save dialog and writes nothing.
                if (!string.IsNullOrWhiteSpace(licensereleaseContent))
                {
                    // For example, "LR-Product (x64)" becomes "LR-Product _x64_" before the
                    // timestamp and ".txt" are added.
                    var fileName = FormatFileName("LR-" + SelectedFeature.ProductName);
                    string fileExtension = "-" + DateTime.Now.ToString("yymmddhhmmss");
                    var outFile = fileName + fileExtension + ".txt";
                    var saveFileDialog = new SaveFileDialog
                    {
                        Filter = "Text file (*.txt)|*.txt",
                        FileName = outFile,
                        DefaultExt = ".txt",
                    };
                    // ShowDialog returns a nullable bool, so comparing with true treats both
                    // cancel (false) and null as "do not save".
                    if (saveFileDialog.ShowDialog() == true)
                    {
                        File.WriteAllText(saveFileDialog.FileName, licensereleaseContent);
                    }
                }
                AdornSetter.RemoveDisabledLook();
            }
            catch (DirectoryNotFoundException)
            {
                NotificationDialog window = new NotificationDialog(Resource.SAM_LICENSERELEASEFILE_CREATE_FAILED_TITLE, Resource.SAM_CREATE_LICENSE_RELEASE_FILE_DIRECTORY_NOT_FOUND, UiHelper.DialogType.Error);
                window.ShowMessage();
            }
            catch (IOException)
            {
                NotificationDialog window = new NotificationDialog(Resource.SAM_LICENSERELEASEFILE_CREATE_FAILED_TITLE, Resource.SAM_CREATE_LICENSE_RELEASE_FILE_IOEXCEPTION, UiHelper.DialogType.Error);
                window.ShowMessage();
            }
            catch (System.Security.SecurityException)
            {
                NotificationDialog window = new NotificationDialog(Resource.SAM_LICENSERELEASEFILE_CREATE_FAILED_TITLE, Resource.SAM_CREATE_LICENSE_RELEASE_FILE_SECURITYEXCEPTION, UiHelper.DialogType.Error);
                window.ShowMessage();
            }
            catch (Exception)
            {
                NotificationDialog window = new NotificationDialog(Resource.SAM_LICENSERELEASEFILE_CREATE_FAILED_TITLE, Resource.SAM_LICENSERELEASEFILE_CREATE_FAILED, UiHelper.DialogType.Error);
                window.ShowMessage();
            }
        }

        /// <summary>
        /// Opens a save dialog that suggests a timestamped CSV name and writes the export only when
        /// the user confirms. Each kind of file error maps to its own localized message.
        /// </summary>
        private void ExportLicenseDetails(object sender)
        {
            try
            {
                AdornSetter.ApplyDisabledLook();
                var saveFileDialog = new SaveFileDialog
                {
                    Filter = "CSV (Comma delimited) (*.csv)|*.csv",
                    FileName = string.Format("LicenseDetails_{0}", DateTime.Now.ToString("yymmddhhmmss")),
                    DefaultExt = ".csv",
                };
                if (saveFileDialog.ShowDialog() == true)
                {
                    LicenseDetailsFileWrite(saveFileDialog.FileName);
                }
                AdornSetter.RemoveDisabledLook();
            }
            catch (DirectoryNotFoundException)
            {
                NotificationDialog window = new NotificationDialog(Resource.SAM_WindowTitle_Save_Failed, Resource.SAM_EXPORT_LICENSE_DETAILS_DIRECTORY_NOT_FOUND, UiHelper.DialogType.Error);
                window.ShowMessage();
            }
            catch (IOException)
            {
                NotificationDialog window = new NotificationDialog(Resource.SAM_WindowTitle_Save_Failed, Resource.SAM_EXPORT_LICENSE_DETAILS_IOEXCEPTION, UiHelper.DialogType.Error);
                window.ShowMessage();
            }
            catch (System.Security.SecurityException)
            {
                NotificationDialog window = new NotificationDialog(Resource.SAM_WindowTitle_Save_Failed, Resource.SAM_EXPORT_LICENSE_DETAILS_SECURITYEXCEPTION, UiHelper.DialogType.Error);
                window.ShowMessage();
            }
            catch(Exception)
            {
                NotificationDialog window = new NotificationDialog(Resource.SAM_WindowTitle_Save_Failed, Resource.SAM_EXPORT_LICENSE_DETAILS_UNKNOWN_ERROR, UiHelper.DialogType.Error);
                window.ShowMessage();
            }
        }

        /// <summary>
        /// Builds one export row per license across the active, expired and deactivated lists of
        /// every product. All rows of a product share the same product and feature text. The file
        /// holds an export-time line, then the header, then the rows, and is overwritten if it
        /// exists.
        /// </summary>
        private void LicenseDetailsFileWrite(string filePath)
        {
            var exportData = new List<LicenseDetailsExportModel>();
            foreach (var item in LicenseDetails)
            {
                // Unlike the grid, this uses only the display name, with no fallback to the base
                // product name.
                var product = item.BaseProductDisplayName;
                string feature = string.Empty;
                if (item.FeatureDetails != null)
                {
                    foreach (var fea in item.FeatureDetails)
                    {
                        // Each feature adds "name version , ", so two features "A" "1" and "B" "2"
                        // give "A 1 , B 2 , ".
                        feature += fea.Name + " " + fea.Version + " , ";
                    }
                    if (feature.Trim().Length > 0)
                    {
                        // Cuts the string at the trimmed length minus one, which drops the
                        // trailing comma. With the two features above the result is "A 1 , B 2 ".
                        feature = feature.Remove(feature.Trim().Length - 1);
                    }
                }
                else
                {
                    // Without a feature list, the product's single feature name and version are
                    // used. When both are empty this gives just a space.
                    feature = item.FeatureName + " " + item.FeatureVersion;
                }
                exportData.AddRange(item.ActiveLicenses.ToExportTemplate(product, feature));
                exportData.AddRange(item.ExpiredLicenses.ToExportTemplate(product, feature));
                exportData.AddRange(item.DeactivatedLicenses.ToExportTemplate(product, feature));
            }
            var fileData = new System.Text.StringBuilder();
            fileData.AppendLine(string.Format(Resource.SAM_LicenseDetails_Export_Time, UiHelper.FormatDateTime(DateTime.Now)));
            fileData.AppendLine(ExportFileHeader);
            exportData.ForEach((item) => fileData.AppendLine(item.ToCsv()));
            File.WriteAllText(filePath, fileData.ToString());
        }
        /// <summary>
        /// First turns each character outside the allowed set (letters, digits, whitespace and a
        /// few marks) into "_". It then collapses each run of underscores into one, so "a/:b"
        /// becomes "a__b" and then "a_b".
        /// </summary>
        private string FormatFileName(string fileName)
        {
            const string replacementString = "_";
            return Regex.Replace(Regex.Replace(fileName,
                                               "[^0-9a-zA-Z-_.\\s]",
                                               replacementString),
                                               replacementString + "+", replacementString);
        }

        /// <summary>
        /// Drops the commands and all data when the window closes. After this the expand and
        /// collapse commands return early, because their guard sees a null list.
        /// </summary>
        private void WindowClosingEvent(object sender)
        {
            CloseDialogBoxCommand = null;
            ExportLicenseDetailsCommand = null;
            ExpandAllDataGridRowDetailsCommnad = null;
            CollapseAllDataGridRowDetailsCommnad = null;
            DownloadReleaseFileCommand = null;
            WindowClosing = null;
            licenses = null;
            licenseInventories = null;
            LicenseDetails = null;
        }

        #endregion

        #region private methods

        /// <summary>
        /// Joins features as "name version" pairs separated by ", ", so two features give "A 1, B
        /// 2". An empty list gives an empty string.
        /// </summary>
        private string stringifyFeatures(List<Evvedor.Common.Dto.Services.DataContracts.FeatureDetails> lstFeatures)
        {
            string strFeatures = string.Empty;
            foreach (var item in lstFeatures)
            {
                strFeatures += string.IsNullOrEmpty(strFeatures) ? item.Name + " " + item.Version : ", " + item.Name + " " + item.Version;
            }
            return strFeatures;
        }

        #endregion
    }
}
