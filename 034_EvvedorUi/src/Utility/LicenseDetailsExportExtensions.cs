/*
 * Converts the active, expired and deactivated licence lists of one product feature into flat
 * LicenseDetailsExportModel rows for export, with one overload per licence kind. Each overload
 * reads its input once, numbers the rows from 1 within its group, and fills display text through
 * TranslationSource and UiHelper. An empty list still produces a single placeholder row whose
 * LicenseType is Resource.None, so an empty group still shows up as a row. The overloads differ
 * only in the group label and in which of the activation, deactivation, expiry and revocation
 * columns they fill.
 */
using System.Collections.Generic;
using System.Linq;
using Evvedor.Common.Dto.Services.DataContracts;
using Evvedor.Ui.Model;
using Evvedor.Ui.Properties;

namespace Evvedor.Ui.Utility
{
    public static class LicenseDetailsExportExtensions
    {
        /// <summary>
        /// Converts active licenses to export template.
        /// </summary>
        /// <param name="activeLicenses">The license which is to be exported.</param>
        /// <param name="productName">Name of the product.</param>
        /// <param name="feature">The Feature.</param>
        /// <returns>Returns license export details.</returns>
        public static IEnumerable<LicenseDetailsExportModel> ToExportTemplate(this IEnumerable<ActiveLicenseDetails> activeLicenses, string productName, string feature)
        {
            // Rows come back in the same order as the input licences.
            var exportData = new List<LicenseDetailsExportModel>();
            // The Select lambda below captures and advances this counter, so three licences get
            // GroupItemIndex 1, 2 and 3.
            int groupItemIndex = 1;
            // Turns a lazy sequence into a list once, so Any and Select below don't enumerate it
            // twice. A null argument makes ToList throw ArgumentNullException.
            var licenses = activeLicenses as IList<ActiveLicenseDetails> ?? activeLicenses.ToList();

            // With no licences, the else branch adds one placeholder row instead of leaving the
            // group without rows.
            if (licenses.Any())
            {
                // AddRange enumerates the Select right away, so the indexes are assigned here in
                // list order. A ProductKey is padded on the right with '*' up to 11 characters, so
                // "ABC12" becomes "ABC12******" and a key of 11 or more characters stays as it is.
                // Active licences have no deactivation or revocation data, so those columns are
                // empty strings.
                exportData.AddRange(
                    licenses.Select(item => new LicenseDetailsExportModel()
                    {
                        Product = productName,
                        Feature = feature,
                        AmosOrderNumber = item.AomsOrderNumber,
                        SKU = item.SKU,
                        Group = Resource.SAM_LicenseDetailsGroup_Active,
                        GroupItemIndex = groupItemIndex++,
                        LicenseType = TranslationSource.Instance[item.LicenseType],
                        ProductKey = string.IsNullOrWhiteSpace(item.ProductKey) ? string.Empty : item.ProductKey.PadRight(11, '*'),
                        Source = item.RequestorId,//no need for translation
                        ActivationDate = TranslationSource.Instance[UiHelper.FormatActionDateTime(item.ActivatedOn)],
                        ActivationMethod = string.IsNullOrEmpty(item.ActivationMethod) ? string.Empty : TranslationSource.Instance[item.ActivationMethod],
                        DeactivationDate = string.Empty,
                        DeactivationMethod = string.Empty,
                        ExpirationDate = TranslationSource.Instance[UiHelper.FormatActionDateTime(item.ExpiredOn)],
                        ActivationId = item.ActivationId,
                        RevocationId = string.Empty,
                        EnvironmentId = item.SwmEnvironmentId
                    }));
            }
            else
            {
                // The placeholder sets only the product, feature, group, index 1 and
                // Resource.None. All other columns keep the model's defaults rather than empty
                // strings.
                exportData.Add(
                    new LicenseDetailsExportModel()
                    {
                        Product = productName,
                        Feature = feature,
                        Group = Resource.SAM_LicenseDetailsGroup_Active,
                        GroupItemIndex = 1,
                        LicenseType = Resource.None
                    });
            }

            // The list is always non-empty: either one row per licence or the single placeholder.
            return exportData;
        }

        /// <summary>
        /// Converts expired licenses to export template.
        /// </summary>
        /// <param name="expiredLicenses">The license which is to be exported.</param>
        /// <param name="productName">Name of the product.</param>
        /// <param name="feature">The feature.</param>
        /// <returns>Returns license export details.</returns>
        public static IEnumerable<LicenseDetailsExportModel> ToExportTemplate(this IEnumerable<ExpiredLicenseDetails> expiredLicenses, string productName, string feature)
        {
            // Builds the same list as the active overload, but under the expired group label.
            var exportData = new List<LicenseDetailsExportModel>();
            // Numbering starts again at 1 here, independent of the other groups.
            int groupItemIndex = 1;
            // Reads the input once, as in the active overload; a null argument throws.
            var licenses = expiredLicenses as IList<ExpiredLicenseDetails> ?? expiredLicenses.ToList();

            // With no expired licences, the placeholder branch runs instead.
            if (licenses.Any())
            {
                // The column mapping is the same as for active licences: ExpirationDate is filled,
                // and the deactivation and revocation columns are empty.
                exportData.AddRange(
                    licenses.Select(item => new LicenseDetailsExportModel()
                    {
                        Product = productName,
                        Feature = feature,
                        AmosOrderNumber = item.AomsOrderNumber,
                        SKU = item.SKU,
                        Group = Resource.SAM_LicenseDetailsGroup_Expired,
                        GroupItemIndex = groupItemIndex++,
                        LicenseType = TranslationSource.Instance[item.LicenseType],
                        ProductKey = string.IsNullOrWhiteSpace(item.ProductKey) ? string.Empty : item.ProductKey.PadRight(11, '*'),
                        Source = item.RequestorId,//no need for translation
                        ActivationDate = TranslationSource.Instance[UiHelper.FormatActionDateTime(item.ActivatedOn)],
                        ActivationMethod = string.IsNullOrEmpty(item.ActivationMethod) ? string.Empty : TranslationSource.Instance[item.ActivationMethod],
                        DeactivationDate = string.Empty,
                        DeactivationMethod = string.Empty,
                        ExpirationDate = TranslationSource.Instance[UiHelper.FormatActionDateTime(item.ExpiredOn)],
                        ActivationId = item.ActivationId,
                        RevocationId = string.Empty,
                        EnvironmentId = item.SwmEnvironmentId
                    }));
            }
            else
            {
                // Placeholder row for the expired group, with index 1 and LicenseType
                // Resource.None.
                exportData.Add(
                    new LicenseDetailsExportModel()
                    {
                        Product = productName,
                        Feature = feature,
                        Group = Resource.SAM_LicenseDetailsGroup_Expired,
                        GroupItemIndex = 1,
                        LicenseType = Resource.None
                    });
            }

            // Returns one row per expired licence or the single placeholder.
            return exportData;
        }

        /// <summary>
        /// Converts deactivated licenses to export template.
        /// </summary>
        /// <param name="deactivatedLicense">The license which is to be exported.</param>
        /// <param name="productName">Name of the product.</param>
        /// <param name="feature">The Feature.</param>
        /// <returns>Returns license export details.</returns>
        public static IEnumerable<LicenseDetailsExportModel> ToExportTemplate(this IEnumerable<DeactivatedLicenseDetails> deactivatedLicense, string productName, string feature)
        {
            // Deactivated rows are the only ones that carry deactivation and revocation data.
            var exportData = new List<LicenseDetailsExportModel>();
            // Per-group counter, starting at 1 as in the other overloads.
            int groupItemIndex = 1;
            // Reads the input once; a null argument throws from ToList.
            var licenses = deactivatedLicense as IList<DeactivatedLicenseDetails> ?? deactivatedLicense.ToList();

            // With no deactivated licences, the placeholder branch runs instead.
            if (licenses.Any())
            {
                // Here DeactivationDate, DeactivationMethod and RevocationId come from the
                // licence, and ExpirationDate is empty. ActivationMethod is translated only when
                // it is non-empty, while DeactivateMethod is passed to the translator whatever its
                // value.
                exportData.AddRange(
                    licenses.Select(item => new LicenseDetailsExportModel()
                    {
                        Product = productName,
                        Feature = feature,
                        AmosOrderNumber = item.AomsOrderNumber,
                        SKU = item.SKU,
                        Group = Resource.SAM_LicenseDetailsGroup_Deactivated,
                        GroupItemIndex = groupItemIndex++,
                        LicenseType = TranslationSource.Instance[item.LicenseType],
                        ProductKey = string.IsNullOrWhiteSpace(item.ProductKey) ? string.Empty : item.ProductKey.PadRight(11, '*'),
                        Source = item.RequestorId,//no need for translation
                        ActivationDate = TranslationSource.Instance[UiHelper.FormatActionDateTime(item.ActivatedOn)],
                        ActivationMethod = string.IsNullOrEmpty(item.ActivationMethod) ? string.Empty : TranslationSource.Instance[item.ActivationMethod],
                        DeactivationDate = TranslationSource.Instance[UiHelper.FormatActionDateTime(item.DeactivatedOn)],
                        DeactivationMethod = TranslationSource.Instance[item.DeactivateMethod],
                        ExpirationDate = string.Empty,
                        ActivationId = item.ActivationId,
                        RevocationId = item.RevocationId,
                        EnvironmentId = item.SwmEnvironmentId
                    }));
            }
            else
            {
                // Placeholder row for the deactivated group, with index 1 and LicenseType
                // Resource.None.
                exportData.Add(
                    new LicenseDetailsExportModel()
                    {
                        Product = productName,
                        Feature = feature,
                        Group = Resource.SAM_LicenseDetailsGroup_Deactivated,
                        GroupItemIndex = 1,
                        LicenseType = Resource.None
                    });
            }

            // Returns one row per deactivated licence or the single placeholder.
            return exportData;
        }
    }
}
