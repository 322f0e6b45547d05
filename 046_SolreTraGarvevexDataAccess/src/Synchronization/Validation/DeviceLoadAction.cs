/*
 * One device's entry in a download plan: its model, name, bus addressing by MAC address and
 * instance number, bus type, and the device operations assessed for it.
 */
using System;
using System.Collections.Generic;
using SolreTra.Garvevex.DataAccess.DataTypes;

namespace SolreTra.Garvevex.DataAccess.Synchronization.Validation
{
    [Serializable]
    public class DeviceLoadAction
    {
        public string Model { get; set; }

        public string Name { get; set; }

        public ushort MacAddress { get; set; }

        public uint? DeviceInstanceNumber { get; set; }

        public uint InstanceNumber { get; set; }

        public BusType BusType { get; set; }

        public List<DeviceAction> Actions { get; set; }
    }
}
