/*
 * Builds a FeatureInfo summary for one compatible pack from the license entries recorded for it.
 * Acceptable packs are reported as removed at once. For other packs, starter and expansion entries
 * are filtered to the still-valid ones. Their quantities are summed and capped at the registered
 * maximum, and one entry supplies the expiry, license model and tamper flag behind the status.
 */
using Evvedor.Service.Constants.Enum;
using Evvedor.Service.NextGen.RmsLicenseManager.Helpers;
using Evvedor.Service.NextGen.RmsLicenseManager.Models;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Evvedor.Service.RmsLicenseManager.Helpers;

public class GetCompatibleFeatureInfo : IGetCompatibleFeatureInfo
{
    private const string perpetualLicenseExpiry = "Never";

    public FeatureInfo GetCompatibleFeatureInformation(CompatibleLicensePacks compatiblePack, IEnumerable<LicenseInformation> licenseInformation, int registeredMaxCount, bool isStackableLicense, int connectedCount)
    {
        // Acceptable packs skip every license lookup, so no licensed quantity or pack type is set
        // on this result.
        if (compatiblePack.Type == "acceptablePack")
            return new FeatureInfo
            {
                FeatureName = compatiblePack.Name,
                FeatureVersion = compatiblePack.Version,
                LicenseType = string.Empty,
                ExpiredOn = string.Empty,
                Status = LicenseStatus.Removed.ToString(),
                MaxCount = registeredMaxCount,
                IsStackableLicense = isStackableLicense,
                ConnectedCount = connectedCount
            };

        var libQty = (int?)0;
        var maxCount = 0;
        // Defaults come from the first entry of any type, so licenseInformation must not be empty,
        // as First throws otherwise.
        var licenseModelType = licenseInformation.First().LicenseModelType;
        var isFeatureTimeTampered = licenseInformation.First().IsFeatureTimeTampered;
        // Defaults point one day back, so with no starter or expansion entries the result reads
        // Expired and carries yesterday's Unix seconds.
        var expiryDate = new DateTimeOffset(DateTime.UtcNow.AddDays(-1));
        var expirityDate = DateTime.UtcNow.AddDays(-1);
        maxCount = registeredMaxCount;
        var expiresString = expiryDate.ToUnixTimeSeconds().ToString();

        var activeLicense = licenseInformation.Where(x=>x.CompatiblePacks.Type == "expansionPack" || x.CompatiblePacks.Type == "starterPack").Select(x => new { LicenseQty = x.CompatiblePacks.LicensedQuantity, ExpirationDate = x.ExpirationDate, ExpiresString = x.ExpiresString, LicenseModelType = x.LicenseModelType, IsFeatureTimeTampered = x.IsFeatureTimeTampered });

        // If the expirity date is greater than or equal to present date, then the license is active and taken into consideration
        var soonestActiveLicenseExpiry = activeLicense.Where(x => x.ExpirationDate >= DateTime.UtcNow || x.ExpiresString == perpetualLicenseExpiry);

        // Sum skips null quantities and gives 0 for no entries, e.g. 3, null and 5 give 8.
        libQty = soonestActiveLicenseExpiry.Sum(x => x.LicenseQty);
      

        // If any license is active the soonest expiring one is taken //
        var effectiveExpirationDate = soonestActiveLicenseExpiry.OrderBy(x => x.ExpirationDate).FirstOrDefault(x => x.ExpirationDate >= DateTime.UtcNow)
            // Else the latest licenses is taken by default //
            ?? activeLicense.OrderBy(x => x.ExpirationDate).LastOrDefault();

        // Perpetual entries dated in the past count toward the sum but are not picked first, so
        // with only those the latest-dated starter or expansion entry supplies the values.
        if(effectiveExpirationDate != null)
        {
            expiresString = effectiveExpirationDate.ExpiresString;
            expirityDate = effectiveExpirationDate.ExpirationDate;
            licenseModelType = effectiveExpirationDate.LicenseModelType;
            isFeatureTimeTampered = effectiveExpirationDate.IsFeatureTimeTampered;
        }

        // Caps the summed quantity, e.g. 8 with maxCount 6 becomes 6.
        libQty = libQty > maxCount ? maxCount : libQty;

        // Tampering is checked first, so a tampered entry reads Invalid even when its date is
        // valid; otherwise "Never" or a date not before now gives Licensed.
        return new FeatureInfo
        {
            FeatureName = compatiblePack.Name,
            FeatureVersion = compatiblePack.Version,
            ExpiredOn = expiresString,
            LicenseType = licenseModelType,
            Status = isFeatureTimeTampered ? "Invalid" : (expiresString == perpetualLicenseExpiry || expirityDate >= DateTime.UtcNow) ? "Licensed" : "Expired",
            LicensedQuantity = libQty,
            MaxCount = maxCount,
            CompatiblePackType = compatiblePack.Type,
            IsStackableLicense = isStackableLicense,
            ConnectedCount = connectedCount
        };
    }
}
