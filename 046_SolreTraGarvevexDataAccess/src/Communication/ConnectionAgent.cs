using System;
using System.Diagnostics;
using System.Threading;
using SolreTra.Garvevex.DataAccess.DataTypes;
using SolreTra.Garvevex.DataAccess.DeviceData;
using SolreTra.Garvevex.DataAccess.LocalRequests;
using SolreTra.Garvevex.DataAccess.Synchronization.Common;
using SolreTra.Garvevex.DataAccess.Types;

namespace SolreTra.Garvevex.DataAccess
{
    /// <summary>How the tool reaches the field bus (connect parameter 1, enum set 147).</summary>
    public enum CommunicationType : ushort
    {
        BTCVT = 0,
        ETHERNET = 1,
        ZIGBEE = 2,
        BACNETIP = 3,
    }

    /// <summary>
    /// The one connection of the tool to a field bus: picks the adapter for the connection type
    /// (SOAP pass-through over Ethernet, the BACnet/IP or Bluetooth MCE), opens and closes the
    /// network through it and sends the device commands.
    /// </summary>
    internal class ConnectionAgent
    {
        private static ConnectionAgent instance;
        private IServiceAdapter adapter;

        internal static ConnectionAgent Instance
        {
            get { return LazyInitializer.EnsureInitialized(ref instance, () => new ConnectionAgent()); }
        }

        /// <summary>Raised when the connection is closed.</summary>
        internal event EventHandler Disconnected;

        internal bool IsConnected { get; private set; }

        internal CommunicationType ConnectionType { get; private set; }

        internal BusType BusType { get; private set; } = BusType.FCBus;

        /// <summary>The reference of the device (supervisor or MCE) the connection goes through.</summary>
        internal string DeviceReferenceName { get; private set; } = string.Empty;

        internal ushort Trunk { get; private set; }

        internal ushort NetworkAddress { get; private set; }

        internal ushort RouterMacAddress { get; private set; } = 0xFF;

        /// <summary>The device id of the bus master of the connection; none is known (a command without a device id is not for it).</summary>
        internal string BusMasterId { get; private set; }

        /// <summary>The adapter of the current (or last) connection; the pass-through one before any.</summary>
        internal IServiceAdapter GetServiceAdaptor()
        {
            return adapter ?? WSAdapter.Instance;
        }

        /// <summary>
        /// Opens the network given by the connect command (parameter 1: connection type, 4: the
        /// supervisor reference, 5: the trunk, 10: the network number) and answers the device's reply.
        /// </summary>
        internal Command Connect(Command connectParam)
        {
            CommandParameter[] parms = connectParam.Parameters;
            ConnectionType = (CommunicationType)ToUShort(parms[0].Value);
            DeviceReferenceName = parms.Length > 3 ? Convert.ToString(parms[3].Value) ?? string.Empty : string.Empty;
            Trunk = parms.Length > 4 ? ToUShort(parms[4].Value) : (ushort)0;
            NetworkAddress = parms.Length > 9 ? ToUShort(parms[9].Value) : (ushort)0;
            switch (ConnectionType)
            {
                case CommunicationType.ETHERNET:
                    adapter = WSAdapter.Instance;
                    break;
                case CommunicationType.BACNETIP:
                    adapter = BacnetIpAdapter.Instance;
                    break;
                case CommunicationType.BTCVT:
                    adapter = BluetoothAdaptor.Instance;
                    break;
                default:
                    throw new ApplicationException("The connection type " + ConnectionType + " is not supported.");
            }
            Command reply;
            var ws = adapter as WSAdapter;
            if (ws != null)
            {
                // Over Ethernet the pass-through session is the connection.
                ws.Open(DeviceReferenceName, Trunk);
                reply = ws.GetConnectionStatus();
            }
            else
            {
                ((MceAdapter)adapter).Start();
                var command = new Command { ID = (ushort)Communication.CommunicationRequest.ConnectNetwork, Parameters = parms };
                reply = Command.Deserialize(adapter.SendCommand(DeviceReferenceName, command.Serialize()));
            }
            IsConnected = reply.ElemType != Command.CommandElements.CmdErrElem;
            Trace.WriteLine(TraceLevel.Verbose, "Connect over " + ConnectionType + ": " + (IsConnected ? "open" : "refused"), "ConnectionAgent", "Connect");
            return reply;
        }

        /// <summary>Closes the network and the adapter, and answers the device's reply.</summary>
        internal Command Disconnect()
        {
            if (adapter == null)
                return new Command { ID = (ushort)Communication.CommunicationRequest.DisconnectNetwork, Parameters = new CommandParameter[0] };
            Command reply;
            try
            {
                var ws = adapter as WSAdapter;
                if (ws != null)
                {
                    ws.Open(null, 1);
                    reply = ws.GetConnectionStatus();
                }
                else
                    reply = SendCommand(DeviceReferenceName, Communication.CommunicationRequest.DisconnectNetwork);
            }
            finally
            {
                var mce = adapter as MceAdapter;
                if (mce != null)
                    mce.Stop();
                IsConnected = false;
                Disconnected?.Invoke(this, EventArgs.Empty);
            }
            return reply;
        }

        /// <summary>The connection status as the device reports it; "not connected" without a connection.</summary>
        internal Command GetConnectionStatus()
        {
            if (adapter == null)
            {
                var status = new GarvevexList { new CustomSerializableGarvevexEnum(0) };
                return new Command { ID = (ushort)Communication.CommunicationRequest.ConnectionStatus, Parameters = new[] { new CommandParameter { Value = status } } };
            }
            return adapter.GetConnectionStatus();
        }

        /// <summary>Sends a command without parameters of its own to a device.</summary>
        internal Command SendCommand(string reference, int commandId)
        {
            // Through a supervisor the command names the trunk it runs on (as 054's device discovery sends it).
            var parameters = GetServiceAdaptor() is WSAdapter ? new[] { new CommandParameter { Value = Trunk } } : new CommandParameter[0];
            var command = new Command { ID = (ushort)commandId, Parameters = parameters };
            return Command.Deserialize(GetServiceAdaptor().SendCommand(reference, command.Serialize()));
        }

        /// <summary>Reads the object of a device reference with a plain attribute read.</summary>
        internal Command ReadAttrsFrDevice(object reference)
        {
            var items = new GarvevexItems { new GarvevexItem(reference.ToString(), new ushort[] { 75 }) };
            GarvevexItems answer = GarvevexItems.Deserialize(GetServiceAdaptor().ReadAttributes(items).ToString());
            var item = (GarvevexItem)answer[0];
            return item.Error != null
                ? new Command { CmdError = item.Error }
                : new Command { Parameters = new CommandParameter[0] };
        }

        /// <summary>The address the connection reaches the devices under.</summary>
        internal string GetAddressReference()
        {
            return DeviceReferenceName + "/$MSTP:" + Trunk;
        }

        /// <summary>Field devices reached over BACnet/IP are told apart by instance number, others by MAC address.</summary>
        internal FcBusCommunicationIdentifierSet DetermineFcBusCommunicationIdentifierForCurrentConnection(string productCode)
        {
            return ConnectionType == CommunicationType.BACNETIP
                ? FcBusCommunicationIdentifierSet.InstanceNumber
                : FcBusCommunicationIdentifierSet.MacAddress;
        }

        private static ushort ToUShort(object value)
        {
            var enumValue = value as GarvevexEnum;
            return enumValue != null ? enumValue.ElementId : Convert.ToUInt16(value);
        }
    }
}
