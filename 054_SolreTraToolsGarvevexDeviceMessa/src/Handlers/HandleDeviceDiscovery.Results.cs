using SolreTra.Tools.Garvevex.DataTypes;
using System.Collections.Generic;
using System.Linq;
using Convert = SolreTra.Tools.Garvevex.DataTypes.Convert;

namespace SolreTra.Tools.Garvevex.DeviceMessaging.Handlers
{
    public partial class HandleDeviceDiscovery
    {
        /// <summary>
        /// Turns the discovered list into results. Each entry is a list of: device name, system name,
        /// MS/TP MAC address, network number, BACoid, model, system status, wireless MAC address,
        /// display name, controller number, DHCP enabled, computer name, IP address (a list of four
        /// bytes), model name and box flow objects. A Null value leaves its member unset.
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
                    BACnetNetworkNumber = Convert.ChangeType<uint>(e[3]),
                    BACoid = (BACoid)e[4],
                    FieldControllerModel = Convert.ChangeType<uint?>(e[5]),
                    JalberioSystemStatus = Convert.ChangeType<uint?>(e[6]),
                    WirelessMacAddress = Text(7),
                    DisplayName = Text(8),
                    ControllerNumber = Convert.ChangeType<uint?>(e[9]),
                    DhcpEnabled = Convert.ChangeType<bool?>(e[10]),
                    ComputerName = Text(11),
                    IpAddress = e[12] is Null ? null : this.GenerateIPAddress(Convert.ToListDataType(e[12])),
                    ModelName = Text(13),
                    BoxFlowObjects = this.GenerateBoxFlowList(e[14]),
                });
            }

            return results;
        }
    }
}
