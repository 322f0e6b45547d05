/*
 * Device plan for a device that is not contacted. Its device information is built locally from the
 * model name the caller gives, and the base pipeline runs its checks against that information.
 * SABus provisioning is decided from the firmware image preference alone, and a shared cached
 * loader is attached.
 */
using SolreTra.Tools.Garvevex.DeviceMessaging;
using SolreTra.Tools.Garvevex.LoadingConversions;
using SolreTra.Tools.Garvevex.Modeling.Control;
using SolreTra.Tools.Garvevex.Objects;
using SolreTra.Tools.Packaging.Licensing;
using Microsoft.Extensions.Logging;
using System;
using System.Threading;
using System.Threading.Tasks;

namespace SolreTra.Tools.Garvevex.DeviceLoading
{
    public class OfflineDevicePlan : DevicePlanBase
    {
        internal OfflineDevicePlan(SolreTra.Tools.Garvevex.DeviceMessaging.RemoteFieldDevice device, string modelName, LoadPlannerOptions options, SolreTra.Tools.Garvevex.Modeling.Control.IControlDataCache dataCache, ILicenseSource licenseSource, SABusProvisioningCache sabpCache, ILoggerFactory logFactory)
            : base(device, options, dataCache, licenseSource, sabpCache, logFactory)
        {
            // These checks run after the base constructor has already been given the same
            // arguments.
            if (device == null) throw new ArgumentNullException("device");
            if (string.IsNullOrWhiteSpace(modelName)) throw new ArgumentNullException("modelName");

            this.Device = device;
            this.ExpectedModelName = modelName;
        }

        protected override Task UpdateDeviceInformation(CancellationToken cancellationToken)
        {
            // Not fetching online data, assign just enough to get things to continue

            _DeviceInformation = new ControllerInformation(Device, new DataTypes.EnumMember(0u));
            // Only the model name is filled in beyond the constructor arguments, and it is taken
            // from the name the caller supplied.
            _DeviceInformation.ModelName = ExpectedModelName;

            return Task.CompletedTask;
        }

        internal override Task<FileObjectContainer> ExecuteCafSABusProvisioningStrategy(SolreTra.Tools.Garvevex.Modeling.Control.DeviceInfoPushFile pushData, CancellationToken cancellationToken)
        {
            var container = new FileObjectContainer((FileOid)pushData.FileID);

            // Is there an SABP Package for this model?
            if (this.SABusProvisioningPackager == null)
            {
                // With no packager there is nothing to load, so the container gets NotApplicable
                // and no loader.
                container.Excuses |= PlanExcuseType.NotApplicable;
                return Task.FromResult(container);
            }

            // Never, RequiredOnly and UpgradeOnly each add NotNecessary; only Always leaves the
            // container without an excuse. The wireless firmware preference is not consulted.
            switch (Options.IncludeFirmwareImages)
            {
                case FilePreference.Never:
                case FilePreference.RequiredOnly:
                    container.Excuses |= PlanExcuseType.NotNecessary;
                    break;
                case FilePreference.UpgradeOnly:
                    Log.LogInformation("Controller already fulfills the provisioning resources");
                    container.Excuses |= PlanExcuseType.NotNecessary;
                    break;
                case FilePreference.Always:
                    break;
                default:
                    break;
            }

            // A loader is attached whenever a packager exists, even when NotNecessary was added
            // above.
            container.Loader = this.SabpCache.GetLoader(this.SABusProvisioningPackager, this.DeviceInformation.ModelName);
            return Task.FromResult(container);
        }
    }
}
