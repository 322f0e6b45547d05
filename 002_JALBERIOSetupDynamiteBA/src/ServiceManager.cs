using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.ServiceProcess;
using System.Xml;
using System.Xml.XPath;
using JALBERIO.Setup.Stick;
using JALBERIO.Setup.Stick.Engines;

namespace JALBERIO.Setup.DynamiteBA
{
    public class ServiceManager : IServiceManager
    {
        ILog log;
        List<ServiceStartInformation> services = new List<ServiceStartInformation>();

        public ServiceManager(ILog log)
        {
            this.log = log;

            // The data file is read in the constructor, so a missing file or a StartService
            // element without Name, PackageId or Sequence makes construction throw.
            FileInfo info = new FileInfo(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BootstrapperApplicationData.xml"));
            using (FileStream fs = info.OpenRead())
            {
                // Parse the bootstrapper data
                XPathDocument document = new XPathDocument(XmlReader.Create(fs, new XmlReaderSettings { DtdProcessing = DtdProcessing.Prohibit, XmlResolver = null }));
                XPathNavigator navigator = document.CreateNavigator();

                XmlNamespaceManager manager = new XmlNamespaceManager(navigator.NameTable);
                manager.AddNamespace("p", @"http://schemas.microsoft.com/wix/2010/BootstrapperApplicationData");

                foreach (var node in navigator.Select("/p:BootstrapperApplicationData/p:StartService", manager))
                {
                    string serviceName = (node as XPathNavigator).SelectSingleNode("@Name").Value;
                    string serviceId = (node as XPathNavigator).SelectSingleNode("@PackageId").Value;
                    int serviceSequence = Int32.Parse((node as XPathNavigator).SelectSingleNode("@Sequence").Value);
                    services.Add(new ServiceStartInformation(serviceName, serviceId, serviceSequence));
                }
            }
        }

        /// <summary>
        /// Starts all services defined in the installer.
        /// </summary>
        /// <remarks>
        /// They are defined in the BootstrapperApplicationData.xml file using the StartService element.
        /// </remarks>
        /// <param name="installedPackageIds">An array of Package Ids, one for each Windows Installer package selected to install.</param>
        public void StartServices(string[] installedPackageIds)
        {
            // Services start in ascending Sequence order. OrderBy is stable, so equal sequences
            // keep their file order. Each service's errors are caught on their own, so one failure
            // does not stop the rest.
            foreach (ServiceStartInformation serviceInfo in services.OrderBy(entry => entry.Sequence))
            {
                try
                {
                    // A service is started only if its package id is among the packages being
                    // installed.
                    if (installedPackageIds.Contains(serviceInfo.Package))
                    {
                        log.LogMessage(String.Format("Starting service '{0}'. Sequence: {1}", serviceInfo.Name, serviceInfo.Sequence));
                        // The service name is compared exactly and is case-sensitive.
                        ServiceController sc = ServiceController.GetServices().FirstOrDefault(x => x.ServiceName == serviceInfo.Name);

                        if (sc == null)
                        {
                            log.LogMessage("Service '" + serviceInfo.Name + "' could not be found.");
                            continue;
                        }

                        // The timeout is 1 minute 30 seconds. It applies only to waits for
                        // Running; the waits for Paused and Stopped have no limit and can block.
                        TimeSpan timeout = new TimeSpan(0, 1, 30);

                        if (sc.Status == ServiceControllerStatus.StartPending || sc.Status == ServiceControllerStatus.ContinuePending)
                        {
                            // Wait until the service starts
                            sc.WaitForStatus(ServiceControllerStatus.Running, timeout);
                        }

                        // If the service is paused
                        if (sc.Status == ServiceControllerStatus.PausePending || sc.Status == ServiceControllerStatus.Paused)
                        {
                            //Wait until the service has finished pausing
                            sc.WaitForStatus(ServiceControllerStatus.Paused);
                            //Stop it
                            sc.Stop();
                            //Wait until the service has stopped
                            sc.WaitForStatus(ServiceControllerStatus.Stopped);
                        }

                        // If the service is stopping
                        if (sc.Status == ServiceControllerStatus.StopPending)
                        {
                            //Wait until the service has finished stopping
                            sc.WaitForStatus(ServiceControllerStatus.Stopped);
                        }

                        // At this point it could be Stopped, Starting or Running
                        if (sc.Status != ServiceControllerStatus.Running)
                        {
                            // Start is called only when the service is not already running; a wait
                            // that times out is caught below and only logged.
                            sc.Start();
                            //Wait until the service has started
                            sc.WaitForStatus(ServiceControllerStatus.Running, timeout);
                        }
                    }
                }
                catch(Exception ex)
                {
                    log.LogMessage(ex.Message);
                    log.LogMessage(ex.StackTrace);
                }
            }
        }
    }
}
