using System;
using System.Collections.Generic;
using System.Globalization;
using SolreTra.Garvevex.DataAccess.DataTypes;

namespace SolreTra.Garvevex.DataAccess.Synchronization.Common
{
    /// <summary>What a load command carries besides its target: files, options and new network values.</summary>
    internal class ApplicationParameters
    {
        public string FileName { get; set; }
        public string ParameterFile { get; set; }
        public bool UseBACoidAddressing { get; set; }
        public byte? DeviceFamily { get; set; }
        public byte? DeviceVersion { get; set; }
        public GarvevexListOf FilesToTransfer { get; set; }
        public bool ResetOnBackgroundCompletion { get; set; }
        public bool UpdateCIF { get; set; }
        public bool? EnableLogic { get; set; }
        public string DeviceName { get; set; }
        public string NewComputerName { get; set; }
        public bool? NewDHCPEnabled { get; set; }
        public string NewIPAddress { get; set; }
        public string NewIPMask { get; set; }
        public string NewIPRouterAddress { get; set; }
        public string NewDomainName { get; set; }
        public string NewDnsServerIpAddresses { get; set; }
        public bool? NewBBMDEnabled { get; set; }
        public string NewBBMDAddressList { get; set; }
        public ushort? FCNetworkAddress { get; set; }
        public ushort? FCBaudRate { get; set; }
        public ushort? SANetworkAddress { get; set; }
        public ushort? SABaudRate { get; set; }
    }

    /// <summary>
    /// A load command as a client submits it. Its parameters, in order: 1 operation (enum), 2 MAC
    /// address, 3 router MAC address, 4 instance number, 5 device id, 6 product code, 7 file
    /// name, 8 network number, 9 PAN id, 10 parameter file, 11 logic enabled, 12 device name;
    /// later ones are optional like these.
    /// </summary>
    internal class UserCommand
    {
        internal UserCommand(Command command, DateTime serverTimestamp)
        {
            CommandParameter[] p = command.Parameters ?? new CommandParameter[0];
            Operation = (OperationType)UShort(Value(p, 0), 0);
            MacAddress = UShort(Value(p, 1), 0);
            RouterMacAddress = UShort(Value(p, 2), 0xFF);
            InstanceNumber = Value(p, 3) == null ? 0 : Convert.ToUInt32(Value(p, 3), CultureInfo.InvariantCulture);
            DeviceGuid = Convert.ToString(Value(p, 4), CultureInfo.InvariantCulture) ?? string.Empty;
            ProductCode = Convert.ToString(Value(p, 5), CultureInfo.InvariantCulture) ?? "*";
            AppParam = new ApplicationParameters
            {
                FileName = Convert.ToString(Value(p, 6), CultureInfo.InvariantCulture),
                ParameterFile = Convert.ToString(Value(p, 9), CultureInfo.InvariantCulture),
                EnableLogic = Value(p, 10) as bool?,
                DeviceName = Convert.ToString(Value(p, 11), CultureInfo.InvariantCulture),
            };
            // An application upload reads the controller's object file (the upload makes the CAF of it).
            if (Operation == OperationType.TransferApplicationToComputer)
                AppParam.FilesToTransfer = new GarvevexListOf { new GarvevexBACoid(SolreTra.GarvevexIII.Constants.ClassId.CID_OBJTYPE_FILE, (uint)FileOid.Moi) };
            TargetNetworkNumber = UShort(Value(p, 7), 0);
            PanId = UShort(Value(p, 8), 0);
            ScheduledDate = serverTimestamp;
        }

        private static object Value(CommandParameter[] parameters, int index)
        {
            return index < parameters.Length ? parameters[index].Value : null;
        }

        private static ushort UShort(object value, ushort defaultValue)
        {
            if (value == null)
                return defaultValue;
            var enumValue = value as GarvevexEnum;
            return enumValue != null ? enumValue.ElementId : Convert.ToUInt16(value, CultureInfo.InvariantCulture);
        }

        internal OperationType Operation { get; set; }
        internal ushort MacAddress { get; set; }
        internal ushort RouterMacAddress { get; set; }
        internal uint InstanceNumber { get; set; }
        internal string DeviceGuid { get; set; }
        internal string ProductCode { get; set; }
        internal ApplicationParameters AppParam { get; set; }
        internal ushort TargetNetworkNumber { get; set; }
        internal ushort PanId { get; set; }
        internal DateTime ScheduledDate { get; set; }
    }

    /// <summary>The download tasks of a command, taken in the order they were added.</summary>
    internal class TaskList
    {
        private readonly List<DownloadType> tasks = new List<DownloadType>();
        private int current = -1;

        internal void AddTask(DownloadType task)
        {
            tasks.Add(task);
        }

        /// <summary>The next task, or Undefined when all are taken.</summary>
        internal DownloadType GetNextTask()
        {
            if (current + 1 >= tasks.Count)
                return DownloadType.Undefined;
            current++;
            return tasks[current];
        }

        /// <summary>The number of the task taken last, from 1 (DownloadAgent: a task is pending while it is below the count).</summary>
        internal ushort GetCurrentTaskIndex { get { return (ushort)(current + 1); } }

        internal ushort GetTasksCount { get { return (ushort)tasks.Count; } }
    }

    /// <summary>A ZigBee device of a PAN: its radio address, MAC address and how many devices route through it.</summary>
    internal class DeviceZigBeeData
    {
        internal DeviceZigBeeData(uint radioAddress, ushort macAddress)
        {
            RadioAddress = radioAddress;
            MacAddress = macAddress;
        }

        internal uint RadioAddress { get; private set; }

        internal ushort MacAddress { get; private set; }

        internal int Associations { get; set; }
    }

    /// <summary>ZigBee tree addressing: the radio address of a device's parent router.</summary>
    internal static class DeviceAnalysis
    {
        /// <summary>A router hands out the addresses of its low byte, so the parent keeps the high byte.</summary>
        internal static uint CheckAddr(uint radioAddress)
        {
            return radioAddress & 0xFF00;
        }
    }

    /// <summary>The communication test results of a SA bus device.</summary>
    internal static class SabBusDeviceStatus
    {
        internal const ushort Online = 0;
    }

    /// <summary>How an upload treats errors of the PSS conversion.</summary>
    public enum PssConversionMode
    {
        FailIfErrors,
        TryIfErrors,
        IgnoreErrors,
    }
}
