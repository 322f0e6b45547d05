using System.Collections.Generic;
using System.Linq;
using SolreTra.Garvevex.DataAccess.DeviceData;

namespace SolreTra.Garvevex.DataAccess.Synchronization.Validation
{
    public partial class DownloadRules
    {
        /// <summary>
        /// Whether a remote (provisioning) package must be sent, once it is known the device can
        /// take one: needed when the application names provisioning resources.
        /// </summary>
        public DataTypes.NeccessityType GetRemotePackageNecessityAssumedFeasible(
            IEnumerable<ProvisioningResource> provisioningResources,
            ushort macAddress,
            uint? deviceInstanceNumber,
            FcBusCommunicationIdentifierSet communicationType,
            out string details)
        {
            var resources = provisioningResources.Where(resource => resource != null).ToList();
            if (resources.Count == 0)
            {
                details = string.Format("No provisioning resources for device {0}.", communicationType == FcBusCommunicationIdentifierSet.InstanceNumber ? deviceInstanceNumber : macAddress);
                return DataTypes.NeccessityType.Unnecessary;
            }
            details = string.Join(", ", resources.Select(resource => resource.ProductCode + " " + resource.ImageType + " " + resource.Version));
            return DataTypes.NeccessityType.Required;
        }
    }
}
