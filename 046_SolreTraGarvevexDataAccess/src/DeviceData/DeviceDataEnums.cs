namespace SolreTra.Garvevex.DataAccess.DeviceData
{
    /// <summary>How a field controller on the FC bus is addressed: by MAC (the data link MAC address) or by instance number.</summary>
    public enum FcBusCommunicationIdentifierSet : ushort
    {
        MacAddress = 0,
        InstanceNumber = 1,
        DatalinkMacAddress = MacAddress,
    }

    /// <summary>The identifier a device takes on the FC bus by default.</summary>
    public enum FcBusDefaultIdentifierSet : uint
    {
        DatalinkMacAddress = 0,
        SlotNumber = 1,
    }

    /// <summary>How files reach a device.</summary>
    public enum TransferToDeviceType : ushort
    {
        FixedFiles = 0,
        BackgroundAndSwitch = 1,
        Netsensor = 2,
        None = 3,
        CodeAndRadio = 4,
        NotPermitted = 5,
    }

    /// <summary>Whether a device provisions its subordinate devices.</summary>
    public enum ProvisioningCapabilityValue : ushort
    {
        NotSupported = 0,
        DynamicDevicesSupported = 1,
    }

    /// <summary>The kinds of communication port of a device.</summary>
    public enum PortType
    {
        Unknown = 0,
        Ethernet,
        Mstp,
        SaBus,
        Wireless,
        Usb,
    }

    /// <summary>A cache of device packages.</summary>
    public interface IDeviceCache
    {
        System.Collections.Generic.IEnumerable<DevicePackage> GetPackages(Resource.PackageType? packageType = null);
    }
}
