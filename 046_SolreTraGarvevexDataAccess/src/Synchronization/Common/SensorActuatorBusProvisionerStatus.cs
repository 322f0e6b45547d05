/*
 * Holds a list of ChildDevice objects and converts it to and from a list of per-device lists, one
 * entry per device in the same order.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SolreTra.Garvevex.DataAccess.DataTypes;
using SolreTra.Garvevex.DataAccess.DeviceData;

namespace SolreTra.Garvevex.DataAccess.Synchronization.Common
{
    public class SensorActuatorBusProvisionerStatus
    {
        public SensorActuatorBusProvisionerStatus(GarvevexList list)
        {
            Devices = new List<ChildDevice>(list.Count);
            for (int i = 0; i < list.Count; i++)
            {
                // Each entry must itself be a list; any other entry becomes null, and the
                // ChildDevice constructor then throws on it.
                Devices.Add(new ChildDevice(list[i] as GarvevexList));
            }
        }

        internal SensorActuatorBusProvisionerStatus(IEnumerable<ChildDevice> list)
        {
            // Copies the sequence into a new list, so later additions to the source sequence don't
            // appear in Devices.
            this.Devices = list.ToList();
        }

        #region Properties

        public List<ChildDevice> Devices { get; set; }

        internal GarvevexList ToData()
        {
            return new GarvevexList(Devices.Select(d => d.ToDataFragment()).ToArray());
        }

        #endregion
    }
}
