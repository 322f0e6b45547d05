/*
 * Turns license activation results into dialogs the user sees. Each Build method walks the
 * responses, skips background licenses, and fills one shared map from a feature key to a message
 * text. It then either passes the whole map to a list dialog or shows the first entry in a single
 * notification dialog. Stackable features get a quantity-aware text, computed from the quantities
 * captured before activation and the current values in LicensedQuantityCache; other features get a
 * fixed success text or the response's own text. The map lives as long as the instance and is
 * never cleared, so entries from earlier Build calls on the same object also appear in later
 * dialogs.
 */
namespace Evvedor.Ui.Utility
{
    using System.Collections.Generic;
    using System.Linq;
    using Evvedor.Common.Configuration;
    using Evvedor.Common.Dto.Services.DataContracts;
    using Evvedor.Ui.Model;
    using Evvedor.Ui.Properties;
    using Evvedor.Ui.View;

    internal sealed class ActivationMessageHelper
    {
        /// <summary>
        /// Scratch value used by BuildActivationMessage between choosing a text and adding it to
        /// the map.
        /// </summary>
        private string dialogContent;
        /// <summary>
        /// Licensed quantity of the feature taken from the initial cache data, that is, before this
        /// activation.
        /// </summary>
        private int initialActivatedCount;
        /// <summary>
        /// Upper limit for the feature's licensed quantity, read from LicensedQuantityCache; it
        /// stays zero until a cache entry is found.
        /// </summary>
        private int maxCount;
        /// <summary>
        /// Licensed quantity after activation, read from LicensedQuantityCache.
        /// </summary>
        private int totalActivatedCount;
        private bool isMultipleActivation = true;
        /// <summary>
        /// Maps a key to a message; keys are name-version pairs, product keys or bare feature
        /// names, depending on which Build method added them.
        /// </summary>
        private IDictionary<string, string> responseMessageDictionary = new Dictionary<string, string>();

        public ActivationMessageHelper()
        {
            this.initialActivatedCount = 0;
            this.maxCount = 0;
            this.totalActivatedCount = 0;
        }

        /// <summary>
        /// initialCacheData holds the quantities captured before activation, under the same
        /// "name-version" keys; comparing them with LicensedQuantityCache shows how much this
        /// activation added.
        /// </summary>
        public void BuildActivationMessage(ActivateResponsev4 activationResponse, IDictionary<string, StackableQuantity> initialCacheData)
        {
            // More than one response selects the list dialog and the multi-feature success text;
            // background licenses count here even though the loop skips them.
            this.isMultipleActivation = activationResponse?.Response.Count > 1;

            foreach (var response in activationResponse.Response.Where(x => !x.IsBackgroundLicense))
            {
                // Key format: name Foo with version 2.0 gives "Foo-2.0".
                string featureNameVersion = string.Format("{0}-{1}", response.FeatureName, response.FeatureVersion);

                if (!response.IsStackable)
                {
                    dialogContent = this.SetDialogContentForSingleFeature(this.isMultipleActivation);
                    // Add throws if the same key arrives twice in one response, whereas the other
                    // Build methods use AddDialogContent, which overwrites.
                    responseMessageDictionary.Add(featureNameVersion, this.dialogContent);
                }
                else
                {
                    if (initialCacheData.ContainsKey(featureNameVersion))
                    {
                        StackableQuantity stackableQuantity;
                        initialCacheData.TryGetValue(featureNameVersion, out stackableQuantity);
                        this.initialActivatedCount = stackableQuantity.licensedQty;
                    }

                    if (LicensedQuantityCache.GetInstance().KeyExistInCache(featureNameVersion))
                    {
                        StackableQuantity stackableQuantity = LicensedQuantityCache.GetInstance().GetValue(featureNameVersion);
                        this.totalActivatedCount = stackableQuantity.licensedQty;
                        this.maxCount = stackableQuantity.maxCount;
                    }

                    // Worked cases with max 5: initial 2 and total 5 reach the limit exactly, so
                    // this text gets the name and the max. Initial 2 and total 7 overshoot it, so
                    // the next text also gets 7 - 5 = 2. Initial 6 takes the fourth branch
                    // whatever the total. Anything else, such as initial 2 and total 4, falls to
                    // the plain success text.
                    if (this.initialActivatedCount < this.maxCount && this.totalActivatedCount == this.maxCount)
                    {
                        this.dialogContent = string.Format(Resource.SAM_Activation_MaxCountEqualsLicensedQty_InitialLicensedQtyLess, response.FeatureName, this.maxCount);
                        responseMessageDictionary.Add(featureNameVersion, this.dialogContent);
                    }
                    else if (this.initialActivatedCount < this.maxCount && this.totalActivatedCount > this.maxCount)
                    {
                        this.dialogContent = string.Format(Resource.SAM_Activation_MaxCountGreaterLicensedQty_IntialLicensedQtyLess, response.FeatureName, this.maxCount, this.totalActivatedCount - this.maxCount);
                        responseMessageDictionary.Add(featureNameVersion, this.dialogContent);
                    }
                    else if (this.initialActivatedCount == this.maxCount && this.totalActivatedCount > this.maxCount && this.maxCount != 0)
                    {
                        // Reached only when the initial count already equals a non-zero max and
                        // the total exceeds it; the amount is total minus initial, for example 8 -
                        // 5 = 3.
                        this.dialogContent = string.Format(Resource.SAM_Activation_MaxCountGreaterLicensedQty_IntiialLicensedQtyAtMax, response.FeatureName, this.maxCount, this.totalActivatedCount - this.initialActivatedCount);
                        responseMessageDictionary.Add(featureNameVersion, this.dialogContent);
                    }
                    else if (this.initialActivatedCount > this.maxCount && this.maxCount != 0)
                    {
                        // Same text as the at-max case, but here the amount is total minus max,
                        // for example initial 6 and total 8 give 8 - 5 = 3.
                        this.dialogContent = string.Format(Resource.SAM_Activation_MaxCountGreaterLicensedQty_IntiialLicensedQtyAtMax, response.FeatureName, this.maxCount, this.totalActivatedCount - this.maxCount);
                        responseMessageDictionary.Add(featureNameVersion, this.dialogContent);
                    }
                    else
                    {
                        // Features with no cached limit (max 0) end up here, because the branches
                        // above exclude max 0 unless the initial count is negative.
                        this.dialogContent = this.SetDialogContentForSingleFeature(this.isMultipleActivation);
                        responseMessageDictionary.Add(featureNameVersion, this.dialogContent);
                    }
                }
            }

            // The dialog choice follows the response count, not the number of entries that reached
            // the map.
            if (this.isMultipleActivation)
            {
                MultipleActivationSuccessMsg();
            }
            else
            {
                ActivationSuccessMsg();
            }
        }

        /// <summary>
        /// Same quantity logic as BuildActivationMessage, but over successful and failed results
        /// held in separate lists; the caller picks the dialog through isMultipleActivation, which
        /// defaults to the single notification.
        /// </summary>
        public void BuildMultipleActivationMessage(MultipleLicenseActivationState multipleLicenseActivation, IDictionary<string, StackableQuantity> initialCacheData, bool isMultipleActivation = false)
        {
            // When both lists are empty, nothing is shown and no dialog opens.
            if (multipleLicenseActivation.successActivateResponse.Count < 1 && multipleLicenseActivation.unSuccessActivateResponse.Count < 1)
            {
                return;
            }

            if (multipleLicenseActivation.successActivateResponse != null)
            {
                foreach (var response in multipleLicenseActivation.successActivateResponse.Where(x => !x.IsBackgroundLicense))
                {
                    string featureNameVersion = string.Format("{0}-{1}", response.FeatureName, response.FeatureVersion);
                    if (!response.IsStackable)
                    {
                        // Non-stackable features keep the text the response already carries
                        // instead of a fixed resource text.
                        this.AddDialogContent(featureNameVersion, response.DialogContent);
                    }
                    else
                    {
                        if (initialCacheData.ContainsKey(featureNameVersion))
                        {
                            StackableQuantity stackableQuantity;
                            initialCacheData.TryGetValue(featureNameVersion, out stackableQuantity);
                            this.initialActivatedCount = stackableQuantity.licensedQty;
                        }

                        if (LicensedQuantityCache.GetInstance().KeyExistInCache(featureNameVersion))
                        {
                            StackableQuantity stackableQuantity = LicensedQuantityCache.GetInstance().GetValue(featureNameVersion);
                            this.totalActivatedCount = stackableQuantity.licensedQty;
                            this.maxCount = stackableQuantity.maxCount;
                        }

                        // Branch conditions and subtractions match BuildActivationMessage; the
                        // worked cases there apply unchanged.
                        if (this.initialActivatedCount < this.maxCount && this.totalActivatedCount == this.maxCount)
                        {
                            this.AddDialogContent(featureNameVersion, string.Format(Resource.SAM_Activation_MaxCountEqualsLicensedQty_InitialLicensedQtyLess, response.FeatureName, this.maxCount));
                        }
                        else if (this.initialActivatedCount < this.maxCount && this.totalActivatedCount > this.maxCount)
                        {
                            this.AddDialogContent(featureNameVersion, string.Format(Resource.SAM_Activation_MaxCountGreaterLicensedQty_IntialLicensedQtyLess, response.FeatureName, this.maxCount, this.totalActivatedCount - this.maxCount));
                        }
                        else if (this.initialActivatedCount == this.maxCount && this.totalActivatedCount > this.maxCount && this.maxCount != 0)
                        {
                            this.AddDialogContent(featureNameVersion, string.Format(Resource.SAM_Activation_MaxCountGreaterLicensedQty_IntiialLicensedQtyAtMax, response.FeatureName, this.maxCount, this.totalActivatedCount - this.initialActivatedCount));
                        }
                        else if (this.initialActivatedCount > this.maxCount && this.maxCount != 0)
                        {
                            this.AddDialogContent(featureNameVersion, string.Format(Resource.SAM_Activation_MaxCountGreaterLicensedQty_IntiialLicensedQtyAtMax, response.FeatureName, this.maxCount, this.totalActivatedCount - this.maxCount));
                        }
                        else
                        {
                            // Cases not covered above fall back to the response's own text.
                            this.AddDialogContent(featureNameVersion, response.DialogContent);
                        }
                    }
                }
            }

            // Failures are added after successes, so a failure for a key that is already present
            // replaces its success message.
            if (multipleLicenseActivation.unSuccessActivateResponse != null)
            {
                foreach (var response in multipleLicenseActivation.unSuccessActivateResponse.Where(x => !x.IsBackgroundLicense))
                {
                    // Online activations are keyed by product key; otherwise the key is the bare
                    // feature name when there is no version, else "name-version".
                    string featureNameVersion = response.IsOnlineActivation ? response.ProductKey : string.IsNullOrEmpty(response.FeatureVersion) ? response.FeatureName : string.Format("{0}-{1}", response.FeatureName, response.FeatureVersion);
                    this.AddDialogContent(featureNameVersion, response.DialogContent);
                }
            }

            if (isMultipleActivation)
            {
                MultipleActivationSuccessMsg();
            }
            else
            {
                ActivationSuccessMsg();
            }
        }

        /// <summary>
        /// Entries are keyed by feature name only, so two entries with the same name leave a single
        /// message, while the choice of dialog still counts list items.
        /// </summary>
        public void BuildMessageForInvalidFileSelection(List<MultipleLicenseActivateResponse> InvalidFileLicenseActivate, bool isMultipleFileSelect = false)
        {
            if (InvalidFileLicenseActivate == null || InvalidFileLicenseActivate.Count < 1)
            {
                return;
            }

            foreach (var response in InvalidFileLicenseActivate)
            {
                var featureNameVersion = response.FeatureName;
                this.AddDialogContent(featureNameVersion, response.DialogContent);
            }

            if (InvalidFileLicenseActivate.Count > 1)
            {
                MultipleActivationForInvalidFileSelectionMsg();
            }
            else
            {
                ActivationInvalidFileSelectionMsg();
            }
        }

        /// <summary>
        /// Indexer assignment inserts or replaces, so a repeated key keeps the last content.
        /// </summary>
        private void AddDialogContent(string key, string content)
        {
            responseMessageDictionary[key] = content;
        }

        /// <summary>
        /// This list dialog and the invalid-file list dialog both receive the whole map and differ
        /// only in window title.
        /// </summary>
        private void MultipleActivationSuccessMsg()
        {
            ActivationMessageDialog activationMessageDlg = new ActivationMessageDialog(Resource.SAM_WindowTitleForActivateSuccessfulNotification, this.responseMessageDictionary);
            activationMessageDlg.ShowMessage();
        }

        private void MultipleActivationForInvalidFileSelectionMsg()
        {
            ActivationMessageDialog activationMessageDlg = new ActivationMessageDialog(Resource.SAM_WindowTitleForActivationError, this.responseMessageDictionary);
            activationMessageDlg.ShowMessage();
        }

        /// <summary>
        /// Shows only the first map entry, as an error; First needs the map to hold at least one
        /// entry.
        /// </summary>
        private void ActivationInvalidFileSelectionMsg()
        {
            string windowTitle = Resource.SAM_WindowTitleForActivationError;
            string dialogContent = this.responseMessageDictionary.First().Value.ToString();
            UiHelper.DialogType dialogType = UiHelper.DialogType.Error;
            NotificationDialog activationMessageDlg = new NotificationDialog(windowTitle, dialogContent, dialogType);
            activationMessageDlg.ShowMessage();
        }

        /// <summary>
        /// The first entry's text is shown with the Success type when it contains the
        /// single-feature success resource, and with Info otherwise; the map must not be empty
        /// here.
        /// </summary>
        private void ActivationSuccessMsg()
        {
            string windowTitle = Resource.SAM_WindowTitleForActivateSuccessfulNotification;
            string dialogContent = this.responseMessageDictionary.First().Value.ToString();
            UiHelper.DialogType dialogType = dialogContent.Contains(Resource.SAM_Activation_SuccessfulMessage) ? UiHelper.DialogType.Success : UiHelper.DialogType.Info;
            NotificationDialog activationMessageDlg = new NotificationDialog(windowTitle, dialogContent, dialogType);
            activationMessageDlg.ShowMessage();
        }

        /// <summary>
        /// A single activation gets the plain success text; a multi-feature run gets the
        /// list-dialog success text.
        /// </summary>
        private string SetDialogContentForSingleFeature(bool isMultipleActivation)
        {
            if (!isMultipleActivation)
            {
                return Resource.SAM_Activation_SuccessfulMessage;
            }
            else
            {
                return Resource.SAM_GraceResponseListDialog_Success;
            }
        }
    }
}
