using System;
using System.Collections.Generic;
using System.Linq;
using System.ServiceProcess;
using JALBERIO.Setup.Stick.Models;

namespace JALBERIO.Setup.Stick
{
    /// <summary>
    /// Stops the StopService entries of the current mode, in ascending Sequence order, and reports
    /// which of them still run.
    /// </summary>
    public class StopServiceManager
    {
        private readonly IList<ServiceInformation> services;
        private readonly ILog log;

        public StopServiceManager(IList<ServiceInformation> services, ILog log)
        {
            this.services = services;
            this.log = log;
        }

        /// <summary>
        /// Names of the listed services that are installed and not stopped.
        /// </summary>
        public IList<string> RunningServices()
        {
            var installed = ServiceController.GetServices();
            return services.OrderBy(x => x.Sequence)
                .Where(x => installed.Any(s => s.ServiceName == x.Name && s.Status != ServiceControllerStatus.Stopped))
                .Select(x => x.Name).ToList();
        }

        /// <summary>
        /// One stop attempt for every running service; returns the services still running.
        /// </summary>
        public IList<string> StopServices(int attempt)
        {
            foreach (var name in RunningServices())
            {
                try
                {
                    log.LogMessage($"Stopping service '{name}', attempt {attempt}");
                    using (var service = new ServiceController(name))
                    {
                        if (service.Status != ServiceControllerStatus.StopPending)
                        {
                            service.Stop();
                        }
                        service.WaitForStatus(ServiceControllerStatus.Stopped, new TimeSpan(0, 1, 30));
                    }
                }
                catch (Exception ex)
                {
                    log.LogMessage(ex.Message);
                }
            }

            return RunningServices();
        }
    }
}
