/*
 * Reads the StartService entries from BootstrapperApplicationData.xml in the application's base
 * directory, once, at construction. StartServices walks those entries in ascending Sequence order.
 * For each entry whose package id is in the given list, it brings the Windows service to Running,
 * stopping a paused service first. An error for one service is logged and the loop moves on to the
 * next.
 */
using JALBERIO.Setup.Stick;
using System;
using System.Collections.Generic;
using System.Linq;
using System.ServiceProcess;
using System.Xml;
using System.Xml.XPath;

namespace JALBERIO.Setup.DynamiteBA
{
    public class ServiceManager : IServiceManager
    {
        private ILog log;
        /// <summary>
        /// Filled only by the constructor and read by StartServices.
        /// </summary>
        private List<ServiceStartInformation> services = new List<ServiceStartInformation>();

        public ServiceManager(ILog log)
        {
            this.log = log;

            var root = new System.IO.DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory);

            var file = new System.IO.FileInfo(System.IO.Path.Combine(root.FullName, "BootstrapperApplicationData.xml"));

            // OpenRead throws if the file is missing, so construction fails.
            using (var stream = file.OpenRead())
            {
                System.Xml.XPath.XPathDocument xPathDocument = new System.Xml.XPath.XPathDocument(stream);
                System.Xml.XPath.XPathNavigator xPathNavigator = xPathDocument.CreateNavigator();

                XmlNamespaceManager manager = new XmlNamespaceManager(xPathNavigator.NameTable);
                // The p prefix is required because XPath names without a prefix match only
                // elements in no namespace; the attribute names below stay unprefixed because
                // unprefixed attributes belong to no namespace.
                manager.AddNamespace("p", @"http://schemas.microsoft.com/wix/2010/BootstrapperApplicationData");

                foreach (XPathNavigator node in xPathNavigator.Select("/p:BootstrapperApplicationData/p:StartService", manager))
                {
                    // A missing Name, PackageId or Sequence attribute makes SelectSingleNode
                    // return null, so the constructor throws; a non-integer Sequence fails in
                    // int.Parse.
                    var name = node.SelectSingleNode("@Name").Value;
                    var package = node.SelectSingleNode("@PackageId").Value;
                    var sequence = int.Parse(node.SelectSingleNode("@Sequence").Value);

                    services.Add(new ServiceStartInformation(name, package, sequence));
                }
            }
        }

        public void StartServices(string[] installedPackageIds)
        {
            // OrderBy is stable, so entries with Sequence 20, 10, 10 run as the two 10s in file
            // order and then the 20.
            foreach (ServiceStartInformation serviceInfo in services.OrderBy(entry => entry.Sequence))
            {
                try
                {
                    // Package ids must match exactly, case included.
                    if (installedPackageIds.Contains(serviceInfo.Package))
                    {
                        log.LogMessage(string.Format("Starting service '{0}'. Sequence: {1}", serviceInfo.Name, serviceInfo.Sequence));

                        // The service name must match exactly, case included; a service that is
                        // not found is logged and skipped.
                        ServiceController service = ServiceController.GetServices().FirstOrDefault(x => x.ServiceName == serviceInfo.Name);

                        if (service == null)
                        {
                            log.LogMessage(string.Format("Service '{0}' could not be found.", serviceInfo.Name));
                            continue;
                        }
                        // 90 seconds, used only for the waits toward Running; the waits for Paused
                        // and Stopped use the overload with no limit.
                        var waitTime = new TimeSpan(0, 1, 30);

                        // If a pending start reaches Running, the Start step below is skipped; a
                        // timeout throws and is handled by the catch.
                        if (service.Status == ServiceControllerStatus.StartPending || service.Status == ServiceControllerStatus.ContinuePending)
                        {
                            service.WaitForStatus(ServiceControllerStatus.Running, waitTime);
                        }

                        // A paused service is stopped so that it can be started fresh below.
                        if (service.Status == ServiceControllerStatus.PausePending || service.Status == ServiceControllerStatus.Paused)
                        {
                            service.WaitForStatus(ServiceControllerStatus.Paused);
                            service.Stop();
                            service.WaitForStatus(ServiceControllerStatus.Stopped);
                        }

                        if (service.Status == ServiceControllerStatus.StopPending)
                        {
                            service.WaitForStatus(ServiceControllerStatus.Stopped);
                        }

                        if (service.Status != ServiceControllerStatus.Running)
                        {
                            service.Start();
                            service.WaitForStatus(ServiceControllerStatus.Running, waitTime);
                        }
                    }
                }
                catch (Exception ex)
                {
                    // The message and stack trace are logged, and the loop continues with the next
                    // service.
                    log.LogMessage(ex.Message);
                    log.LogMessage(ex.StackTrace);
                }
            }
        }
    }

    public class ServiceStartInformation
    {
        public string Name { get; private set; }
        public string Package { get; private set; }
        public int Sequence { get; private set; }

        public ServiceStartInformation(string Name, string Package, int Sequence)
        {
            this.Name = Name;
            this.Package = Package;
            this.Sequence = Sequence;
        }
    }
}
