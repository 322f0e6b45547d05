using SolreTra.Garvevex.DataAccess.DataTypes;
using SolreTra.Garvevex.DataAccess.DeviceData;
using SolreTra.Garvevex.DataAccess.Resource;
using SolreTra.Garvevex.DataAccess.Synchronization.Common;
using System;
using System.Collections.Generic;

namespace SolreTra.Garvevex.DataAccess.Synchronization.Operation
{
    /// <summary>
    /// A query to find matching product code resources installed on this client.
    /// Used in the CTM startup agent operation.
    /// </summary>
    public class PackageResourceInformationQuery
    {
        /// <summary>
        /// Creates a query for the resources <see cref="DeviceResource"/> of the latest device package
        /// that matches the product code and versions.
        /// </summary>
        /// <param name="productCode">Six character product code</param>
        /// <param name="deviceFamily">Bacnet device family or null</param>
        /// <param name="deviceVersion">Bacnet device version or null</param>
        /// <param name="currentMainCodeVersion">current main code version or zero</param>
        /// <returns>Query for the matching cached resources</returns>
        public static PackageResourceInformationQuery CreateDevicePackageResourceQuery(
            string productCode, byte? deviceFamily, byte? deviceVersion, ExtendedVersion currentMainCodeVersion)
        {
            if (string.IsNullOrEmpty(productCode))
            {
                throw new ArgumentException("Parameter cannot be null or empty", "productCode");
            }

            var devicePackage = CacheFactory.Instance.DeviceCache.GetLatestPackageByProductCodeAndVersions(
                productCode, deviceFamily, deviceVersion);

            // The product code is captured as a constant lookup; a null package gives a null
            // strategy, and Execute then returns an empty list.
            var query = new PackageResourceInformationQuery(() => productCode,
                devicePackage == null ? null : devicePackage.LoadStrategy);

            if (devicePackage != null)
            {
                var provisioningCapability = devicePackage.DeviceData.FieldController.ProvisioningCapability;
                // The remote package is only offered when the field controller supports dynamic
                // devices and the running main code is at least the minimum version; a zero
                // current version therefore never qualifies unless the minimum is also zero.
                if (provisioningCapability.ProvisioningCapabilityValue ==
                    ProvisioningCapabilityValue.DynamicDevicesSupported &&
                    provisioningCapability.MinimumVersion <= currentMainCodeVersion)
                {
                    query.IncludeFileOid = FileOid.RemotePackage;
                }

                // Radio code is never reported for device packages.
                query.ExcludeFileOid = FileOid.RadioCode;
            }

            return query;
        }

        /// <summary>
        /// CreateRadioPackageResourceQuery will lookup to see if there is an additional updated radio code for this <paramref name="productCode"/>.
        /// </summary>
        /// <param name="productCode">6 character product code</param>
        /// <param name="macAddress">MAC Address</param>
        /// <returns>Query for the matching radio code resources.</returns>
        /// <exception cref="ArgumentException">if <paramref name="productCode"/> is null or empty</exception>
        public static PackageResourceInformationQuery CreateRadioPackageResourceQuery(string productCode, ushort macAddress)
        {
            if (string.IsNullOrEmpty(productCode))
            {
                throw new ArgumentException("Parameter cannot be null or empty", "productCode");
            }

            return new PackageResourceInformationQuery(
                () =>
                {
                    // The radio prefix is computed lazily inside the lookup; an empty prefix is
                    // turned into null so GetResourcesForProduct ends with no results.
                    var radioProductCode = CommandManagement.CommandHandler.DetermineRadioCodePrefix(productCode, macAddress);
                    return string.IsNullOrEmpty(radioProductCode) ? null : radioProductCode;
                },
                DownloadAgent.GetResourceStrategyForRadioCode()
                );
        }

        /// <summary>
        /// CreateRadioPackageResourceQuery will lookup to see if there is an additional updated radio code for this <paramref name="productCode"/>.
        /// </summary>
        /// <param name="productCode">Bacnet product code of device</param>
        /// <param name="coprocessorVersionAttr">The bacnet binary input attribute 2050 value in form x.y.z</param>
        /// <returns>Query for the matching radio code resources.</returns>
        /// <exception cref="ArgumentException">if <paramref name="coprocessorVersionAttr"/> is null or empty</exception>
        public static PackageResourceInformationQuery CreateRadioPackageResourceQuery(string productCode, string coprocessorVersionAttr)
        {
            // Only the coprocessor attribute is checked in this overload; the product code is
            // passed on to the prefix lookup as given.
            if (string.IsNullOrEmpty(coprocessorVersionAttr))
            {
                throw new ArgumentException("Parameter cannot be null or empty", "coprocessorVersionAttr");
            }

            return new PackageResourceInformationQuery(
                () =>
                {
                    var radioProductCode = CommandManagement.CommandHandler.DetermineRadioCodePrefix(productCode, coprocessorVersionAttr);
                    return string.IsNullOrEmpty(radioProductCode) ? null : radioProductCode;
                },
                DownloadAgent.GetResourceStrategyForRadioCode()
                );
        }

        /// <summary>
        /// The constructor
        /// </summary>
        /// <param name="productCodeLookup">Factory for 6 character product code</param>
        /// <param name="loadStrategy">Loading strategy to cache or null</param>
        private PackageResourceInformationQuery(Func<string> productCodeLookup, IResourceLoadStrategy loadStrategy)
        {
            // Every query needs a lookup delegate, because Execute invokes it unconditionally once
            // a strategy is present.
            if (productCodeLookup == null)
            {
                throw new ArgumentNullException("productCodeLookup");
            }

            this.ProductCodeLookup = productCodeLookup;
            this.LoadStrategy = loadStrategy;
        }

        /// <summary>
        /// Gets or sets the function that resolves the product code
        /// (the lookup may return null).
        /// </summary>
        /// <value>The product code lookup.</value>
        private Func<string> ProductCodeLookup { get; set; }

        /// <summary>
        /// Gets or sets the cache for the query
        /// </summary>
        /// <value>The load strategy.</value>
        private IResourceLoadStrategy LoadStrategy { get; set; }

        /// <summary>
        /// Gets or sets the file OID that must not be included in the response
        /// </summary>
        /// <value>The exclude file oid.</value>
        private FileOid ExcludeFileOid { get; set; }

        /// <summary>
        /// Gets or sets the file that must be added as a new resource
        /// </summary>
        /// <value>The include file oid.</value>
        private FileOid IncludeFileOid { get; set; }

        /// <summary>
        /// Executes the current query.
        /// </summary>
        /// <returns>List of allowed resources</returns>
        public GarvevexList Execute()
        {
            // No load strategy means no matching device package or radio strategy, so an empty
            // list is returned and no product code lookup runs.
            if (LoadStrategy == null)
            {
                return new GarvevexList(0);
            }

            var data = new GarvevexList();
            // The product code is resolved here, on each Execute call, not when the query is
            // created, so a radio lookup sees current state; a null or empty result yields an
            // empty list.
            foreach (var resource in PackageResourceInformationQuery.GetResourcesForProduct(LoadStrategy, ProductCodeLookup.Invoke()))
            {
                // ExcludeFileOid stays at its default unless a device package was found, so radio
                // queries only skip resources whose OID equals that default.
                if (resource.FileOid != this.ExcludeFileOid)
                {
                    // Each entry is a three-member struct in the order OID, version text, size;
                    // the size is narrowed to 32 bits.
                    var item = new GarvevexStruct(3);
                    item.Add(resource.FileOid.ToBACoid());
                    item.Add(resource.Version.ToString());
                    item.Add((UInt32)resource.Size);
                    data.Add(item);
                }
            }

            // if file OID is not zero add it with dummy value version and file length.
            if (this.IncludeFileOid != default(FileOid))
            {
                var item = new GarvevexStruct(3);
                item.Add(this.IncludeFileOid.ToBACoid());
                item.Add("0.0.0.0");
                item.Add((UInt32)0);
                data.Add(item);
            }

            return data;
        }

        /// <summary>
        /// Gets the resources for product.
        /// </summary>
        /// <param name="strategy">The strategy.</param>
        /// <param name="productCode">The product code.</param>
        /// <returns>List of Device Resource</returns>
        public static IEnumerable<DeviceResource> GetResourcesForProduct(IResourceLoadStrategy strategy, string productCode)
        {
            // A null or empty product code ends the sequence at once, before the strategy is asked
            // for its resources.
            if (string.IsNullOrEmpty(productCode))
            {
                yield break;
            }

            foreach (string resourceName in strategy.GetAllResources())
            {
                // Names that do not parse as versioned resources come back null and are skipped,
                // as are those for other products.
                var resource = DeviceResource.ParseVersionedResource(strategy, resourceName);
                // Product codes are compared without regard to case.
                if (resource == null || !resource.ProductCode.Equals(productCode, StringComparison.InvariantCultureIgnoreCase))
                {
                    continue;
                }

                yield return resource;
            }
        }
    }
}
