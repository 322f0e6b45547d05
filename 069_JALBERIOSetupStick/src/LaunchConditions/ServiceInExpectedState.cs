/*
 * Launch condition on a Windows service. It passes when no service has the given name, or when the
 * service is Running or Stopped. It fails in any other status, such as StartPending, StopPending
 * or Paused. The check also stores the service's display name for the failure message.
 */
using System.Linq;
using System.ServiceProcess;
using JALBERIO.Setup.Stick.Properties;

namespace JALBERIO.Setup.Stick.LaunchConditions
{
    public class ServiceInExpectedState : LaunchCondition
    {
        string serviceName;
        /// <summary>
        /// Set only when DetermineIfConditionIsMet finds the service. Until then it is null, and
        /// the message shows an empty name before the service name in brackets.
        /// </summary>
        string displayName;
        public ServiceInExpectedState(ILog log, string serviceName)
            : base(log)
        {
            this.serviceName = serviceName;
        }

        public override string ExceptionMessage
        {
            get
            {
                return string.Format(Resources.ServiceInUnknownState, displayName + " (" + serviceName + ")");
            }
        }

        protected override bool DetermineIfConditionIsMet()
        {
            // The service name must match exactly, including letter case.
            if (ServiceController.GetServices().Any(x => x.ServiceName == serviceName))
            {
                ServiceController service = ServiceController.GetServices().Where(x => x.ServiceName == serviceName).Single();
                log.LogMessage("Service (" + serviceName + ") state: " + service.Status.ToString());
                displayName = service.DisplayName;
                // Only these two settled states pass; any pending or paused state fails.
                return service.Status == ServiceControllerStatus.Running || service.Status == ServiceControllerStatus.Stopped;
            }
            else
            {
                log.LogMessage("Service (" + serviceName + ") not found");
                return true;
            }
        }
    }
}
