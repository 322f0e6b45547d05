using SolreTra.Tools.Garvevex.DataTypes;
using System.Collections.Generic;
using System.Linq;
using Convert = SolreTra.Tools.Garvevex.DataTypes.Convert;

namespace SolreTra.Tools.Garvevex.DeviceMessaging.Handlers
{
    public partial class HandleDeviceDiscovery
    {
        /// <summary>
        /// Turns the discovered list into results. Each entry is a list of (in 001's layout,
        /// ModMain.GetDiscoveredDevices): device name, system name, MS/TP MAC address, model, system
        /// status, network number, (unused), wireless MAC address, display name, BACoid, controller
        /// number, DHCP enabled, computer name, IP address (a list of four bytes), model name and box
        /// flow objects. A Null value leaves its member unset.
        /// </summary>
        private IEnumerable<DeviceDiscoveryResult> AssembleResults(List discoveryValues)
        {
            var results = new List<DeviceDiscoveryResult>();
            foreach (List e in discoveryValues.Select(x => Convert.ToListDataType(x)))
            {
                string Text(int i) => e[i] is Null ? null : e[i].ToString();
                results.Add(new DeviceDiscoveryResult(this.Request.Device, this.Request.TrunkNumber)
                {
                    DeviceObjectName = Text(0),
                    ControlSystemObjectName = Text(1),
                    MstpMacAddress = Convert.ChangeType<uint>(e[2]),
                    FieldControllerModel = Convert.ChangeType<uint?>(e[3]),
                    JalberioSystemStatus = Convert.ChangeType<uint?>(e[4]),
                    BACnetNetworkNumber = Convert.ChangeType<uint>(e[5]),
                    WirelessMacAddress = Text(7),
                    DisplayName = Text(8),
                    BACoid = (BACoid)e[9],
                    ControllerNumber = Convert.ChangeType<uint?>(e[10]),
                    DhcpEnabled = Convert.ChangeType<bool?>(e[11]),
                    ComputerName = Text(12),
                    IpAddress = e[13] is Null ? null : this.GenerateIPAddress(Convert.ToListDataType(e[13])),
                    ModelName = Text(14),
                    BoxFlowObjects = this.GenerateBoxFlowList(e[15]),
                });
            }

            return results;
        }
    }
}
