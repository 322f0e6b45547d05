using System;
using System.ServiceModel.Configuration;
using System.ServiceModel.Description;

namespace Evvedor.Service.LicenseService.ServiceImplementations
{
    /// <summary>
    /// This class extends BehaviorExtensionElement
    /// </summary>
    public class ServiceBehaviorExtensionElement : BehaviorExtensionElement
    {
        /// <summary>
        /// Get type of service behavior
        /// </summary>
        public override Type BehaviorType
        {
            get
            {
                return typeof(ServiceEndPointBehavior);
            }
        }

        /// <summary>
        /// Create service behavior.
        /// </summary>
        /// <returns>Service behavior </returns>
        protected override object CreateBehavior()
        {
            return new ServiceEndPointBehavior();
        }
    }
}
