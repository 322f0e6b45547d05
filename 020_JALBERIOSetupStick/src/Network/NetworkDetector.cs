/*
 * Finds usable IPv4 adapters in two passes. First, WMI Win32_NetworkAdapter gives connection names
 * whose NetConnectionStatus equals ConnectionStatus and that avoid the excluded name fragments.
 * Second, System.Net.NetworkInformation keeps the interfaces with those exact names that are up,
 * not loopback and IPv4-capable. Non-vEthernet interfaces come first and vEthernet ones after,
 * each group sorted by IPv4 interface index. Each interface with an IPv4 unicast address becomes a
 * NetworkAdapterModel. An exception in either pass is logged and an empty list is returned.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Management;
using System.Net.NetworkInformation;
using System.Net.Sockets;

namespace JALBERIO.Setup.Stick.Network 
{
    public class NetworkDetector
    {
        public static IList<NetworkAdapterModel> DetermineNetworkAdapters(ILog bundleLog)
        {
            // Only adapters whose WMI NetConnectionStatus converts to this value survive the first
            // pass.
            const int ConnectionStatus = 2;
            try
            {
                bundleLog.LogMessage("Finding Adapters");
                
                var compatibleNicNames = new List<string>();

                var scope = new ManagementScope();
                var query = new ObjectQuery("Select * From Win32_NetworkAdapter");
                bundleLog.LogMessage($"ObjectQuery - {query}");
                
                var searcher = new ManagementObjectSearcher(scope, query);
                bundleLog.LogMessage($"ManagementObjectSearcher - {searcher}");
                
                var finder = searcher.Get();
                bundleLog.LogMessage($"ManagementObjectCollection - {finder}");

                foreach (ManagementObject queryObj in finder)
                {
                    // Both properties must be non-null before the status is converted, so adapters
                    // without a connection ID or a status are skipped.
                    if (queryObj.Properties["NetConnectionID"].Value != null &&
                        queryObj.Properties["NetConnectionStatus"].Value != null &&
                        Convert.ToInt32(queryObj.Properties["NetConnectionStatus"].Value) == ConnectionStatus)
                    {
                        var name = Convert.ToString(queryObj.Properties["NetConnectionID"].Value);

                        // Case-sensitive substring test: a name such as "Network Bridge" is logged
                        // and dropped.
                        if (name.Contains("Bluetooth") || name.Contains("Bridge") || name.Contains("GarvevexInternal") || name.Contains("Default Switch"))
                        {
                            bundleLog.LogMessage("REMOVING adapter option : '" + name + "'");
                        }
                        else
                        {
                            bundleLog.LogMessage("Found compatible adapter name '" + name + "'");
                            compatibleNicNames.Add(name);
                        }
                           
                    }
                }

                // Returning here skips the System.Net pass entirely when WMI found nothing.
                if (compatibleNicNames.Count == 0)
                {
                    bundleLog.LogMessage("No compatible adapters found! Please check the machine configuration.");
                    return new List<NetworkAdapterModel>();
                }

                bundleLog.LogMessage($"Found {compatibleNicNames.Count} possible adapters. Checking further criteria for - {string.Join(",", compatibleNicNames)}");

                var retVal = new List<NetworkAdapterModel>();

                // Names must equal a WMI connection ID exactly. vEthernet interfaces are left out
                // here and collected separately below so that they end up after the others.
                var networkInterfaces = NetworkInterface.GetAllNetworkInterfaces()
                    .Where(x => 
                        compatibleNicNames.Contains(x.Name) &&
                        x.OperationalStatus == OperationalStatus.Up &&
                        x.NetworkInterfaceType != NetworkInterfaceType.Loopback &&
                        x.Supports(NetworkInterfaceComponent.IPv4) &&
                        !x.Name.Contains("vEthernet"))
                    .OrderBy(y => y.GetIPProperties().GetIPv4Properties().Index).ToList();

                var virtualNetworkInterfaces = NetworkInterface.GetAllNetworkInterfaces()
                    .Where(x =>
                        compatibleNicNames.Contains(x.Name) &&
                        x.OperationalStatus == OperationalStatus.Up &&
                        x.NetworkInterfaceType != NetworkInterfaceType.Loopback &&
                        x.Supports(NetworkInterfaceComponent.IPv4) &&
                        x.Name.Contains("vEthernet"))
                    .OrderBy(y => y.GetIPProperties().GetIPv4Properties().Index).ToList();

                // Resulting order, for example: Ethernet (index 12), Wi-Fi (index 5) and vEthernet
                // (index 3) become Wi-Fi, Ethernet, vEthernet.
                networkInterfaces.AddRange(virtualNetworkInterfaces);

                if (networkInterfaces.Count == 0)
                {
                    bundleLog.LogMessage("None of the possible adapters were found to be operational! Please check the machine configuration.");
                    return new List<NetworkAdapterModel>();
                }

                foreach (var networkInterface in networkInterfaces)
                {
                    // Upper-case hex byte pairs joined by colons, e.g. bytes 0x0A, 0x1B give
                    // "0A:1B"; an interface with no physical address gives an empty string.
                    var mac = string.Join(":", networkInterface.GetPhysicalAddress().GetAddressBytes().Select(b => b.ToString("X2")));
                    bundleLog.LogMessage("Checking for IP address info of NetworkInterface '" + networkInterface.Name + ", " + networkInterface.Description + "' with MAC '" + mac + "'");

                    // Only the first IPv4 unicast address is used; an interface with IPv6
                    // addresses only is skipped.
                    var ipAddress =
                        networkInterface.GetIPProperties().UnicastAddresses.FirstOrDefault(x =>
                            x.Address.AddressFamily == AddressFamily.InterNetwork);

                    if (ipAddress == null)
                    {
                        bundleLog.LogMessage($"NetworkInterface '" + networkInterface.Name + ", " + networkInterface.Description + "' with MAC '" + mac + "' doesn't have any IP addresses! continuing...");
                        continue;
                    }

                    var ip = ipAddress.Address.ToString();
                    
                    // DHCP is inferred from the presence of any DHCP server address: 1 if there is
                    // at least one, else 0.
                    var isDhcpEnabled = networkInterface.GetIPProperties().DhcpServerAddresses.Any() ? 1 : 0;
                    
                    retVal.Add(new NetworkAdapterModel
                    {
                        Name = networkInterface.Name,
                        IpAddress = ip,
                        MacAddress = mac,
                        IsDhcpEnabled = isDhcpEnabled
                    });
                    
                    bundleLog.LogMessage($"Including {networkInterface.Name} - {networkInterface.Description} - {ip} - {mac} - DhcpEnabled {isDhcpEnabled}.");
                }

                // Reached when every remaining interface lacked an IPv4 address.
                if (retVal.Count == 0)
                {
                    bundleLog.LogMessage("Result is empty. Please check the machine configuration.");
                    return new List<NetworkAdapterModel>();
                }

                return retVal;
            }
            catch (Exception e) {
                // Every failure ends here after logging, so the caller gets an empty list that
                // looks the same as finding no adapters.
                bundleLog.LogMessage($"Error occurred while getting adapters : {e}. Returning empty list of adapters.");
            }
            return new List<NetworkAdapterModel>();
        }
    }
}
