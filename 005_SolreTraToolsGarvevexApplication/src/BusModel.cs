using SolreTra.Tools.Garvevex.Classes;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Packaging;
using SolreTra.Tools.Useful;
using SolreTra.Tools.Useful.DataStructures;

namespace SolreTra.Tools.Garvevex.Applications.Controllers
{
  /// <summary>Represents a Bus (Mstp-Device-Dev-Object with Class: 12) Model in the Garvevex Network Tool's data.</summary>
  public class BusModel : ModelBase
  {
    /// <summary>
    /// Every field is a lazy cache, so no node value is read or converted until its property is
    /// first used; a malformed or absent entry throws then, not in the constructor.
    /// </summary>
    private LazyCache<int> number = null;
    private LazyCache<bool> dhcpEnabled = null;
    private LazyCache<int> minimumAvailableAddress = null;
    private LazyCache<int> maximumAvailableAddress = null;
    private LazyCache<EnumWithSet> type = null;
    private LazyCache<string> physicalAddress = null;
    /// <summary>
    /// Nullable because these entries can be absent in older tool data; callers must handle null
    /// rather than expect a default range.
    /// </summary>
    private LazyCache<int?> minimumAvailableNetworkAddress = null;
    private LazyCache<int?> maximumAvailableNetworkAddress = null;
    private LazyCache<int?> networkAddress = null;
    /// <summary>
    /// These enum-backed entries hold the raw set value and convert on each property read through
    /// MemberAs, so only the lookup is cached, not the typed member.
    /// </summary>
    private LazyCache<EnumWithSet> communicationOption = null;
    private LazyCache<EnumWithSet> baudRate = null;
    private LazyCache<EnumWithSet> @class = null;
    /// <summary>
    /// Read as a plain int even though the entry can be absent in older NAE data, so reading it on
    /// such a node depends on how CreateLazyCachedInt treats a missing value.
    /// </summary>
    private LazyCache<int> instance = null;
    private LazyCache<EnumWithSet> physicalAddressType = null;
    private LazyCache<int?> n2MinimumAvailableAddress = null;
    private LazyCache<int?> n2MaximumAvailableAddress = null;
    private LazyCache<string> name = null;
    private LazyCache<string> description = null;

    /// <summary>Bus Number. For controllers supporting more than one Network Port (such as NCE16xx and NCE3100), this identifier is used to distinguish between Network Ports with a number 1, 2, 3 or 4. For other controllers, this parameter is not supported.</summary>
    public int Number { get { return this.number.Value; } }

    /// <summary>Automatically obtains IP address over DHCP.</summary>
    public bool DHCPEnabled { get { return this.dhcpEnabled.Value; } }

    /// <summary>Minimum Available Address of the fieldbus bus.</summary>
    public int MinimumAvailableAddress { get { return this.minimumAvailableAddress.Value; } }

    /// <summary>Maximum Available Address of the fieldbus bus.</summary>
    public int MaximumAvailableAddress { get { return this.maximumAvailableAddress.Value; } }

    /// <summary>Specifies the network device type of the device for this MS/TP data link.</summary>
    public MstpDataLinkBusTypeSet Type { get { return this.type.Value.MemberAs<MstpDataLinkBusTypeSet>(); } }

    /// <summary>Serial Number for the version of the device that is attached to this MS/TP bus. This parameter is valid only for devices of Class 0 or 1. This information is automatically transferred as part of the device auto-discovery process.</summary>
    public string PhysicalAddress { get { return this.physicalAddress.Value; } }

    /// <summary>Minimum Available Network Address of the Bus; no value exists for backwards compatibility in R6.5 and earlier.</summary>
    public int? MinimumAvailableNetworkAddress { get { return this.minimumAvailableNetworkAddress.Value; } }

    /// <summary>Maximum Available Network Address of the Bus; no value exists for backwards compatibility in R6.5 and earlier.</summary>
    public int? MaximumAvailableNetworkAddress { get { return this.maximumAvailableNetworkAddress.Value; } }

    /// <summary>Specifies the address of the bus router -- SA or IEB; value only exists in the NAE management tool; for backwards compatibility, this value does not exist on NAE applications in R6.5 or lower.</summary>
    public int? NetworkAddress { get { return this.networkAddress.Value; } }

    /// <summary>Specifies the network coverage type for this MS/TP data link; value only exists in the NAE management tool; for backwards compatibility, this value does not exist on NAE applications in R6.5 or lower.</summary>
    public MstpDataLinkCommunicationOptionSet CommunicationOption { get { return this.communicationOption.Value.MemberAs<MstpDataLinkCommunicationOptionSet>(); } }

    /// <summary>Specifies the speed (in baud) of this MS/TP bus; value only exists in the NAE management tool; for backwards compatibility, this value does not exist on NAE applications in R6.5 or lower.</summary>
    public MstpDataLinkBaudRateSet BaudRate { get { return this.baudRate.Value.MemberAs<MstpDataLinkBaudRateSet>(); } }

    /// <summary>Specifies the Device Object Class; value only exists in the NAE management tool; for backwards compatibility, this value does not exist on NAE applications in R6.5 or lower.</summary>
    public ClassSet Class { get { return this.@class.Value.MemberAs<ClassSet>(); } }

    /// <summary>Specifies the instance; value only exists in the NAE management tool; for backwards compatibility, this value does not exist on NAE applications in R6.5 or lower.</summary>
    public int Instance { get { return this.instance.Value; } }

    /// <summary>Specifies the address format for the field device in this MS/TP network; value only exists in the NAE management tool; for backwards compatibility, this value does not exist on NAE applications in R6.5 or lower.</summary>
    public PhysicalAddressTypeSet PhysicalAddressType { get { return this.physicalAddressType.Value.MemberAs<PhysicalAddressTypeSet>(); } }

    /// <summary>Minimum Available Address of the N2 bus; value only exists in the NAE management tool; for backwards compatibility, this value does not exist on NAE applications in R6.5 or lower.</summary>
    public int? N2MinimumAvailableAddress { get { return this.n2MinimumAvailableAddress.Value; } }

    /// <summary>Maximum Available Address of the N2 bus; value only exists in the NAE management tool; for backwards compatibility, this value does not exist on NAE applications in R6.5 or lower.</summary>
    public int? N2MaximumAvailableAddress { get { return this.n2MaximumAvailableAddress.Value; } }

    /// <summary>The Name of the bus device; ex: ACM MN.</summary>
    public string Name { get { return this.name.Value; } }

    /// <summary>The Description of the bus device; ex: N2 IP over VLAN.</summary>
    public string Description { get { return this.description.Value; } }

    /// <summary>Initializes a new instance and sets the read-only properties (should not call outside of this class or the factory).</summary>
    /// <param name="busNode">The Bus Model node to initialize from.</param>
    /// <param name="feature">The Feature the model belongs to for translation and versioning.</param>
    internal BusModel(DomNode busNode, Feature feature) : base(feature)
    {
      // Each entry is looked up by the property's own name via nameof, so renaming a property
      // changes the node key it reads; keep names in step with the tool data.
      this.number = CreateLazyCachedInt(busNode, nameof(Number));
      this.dhcpEnabled = CreateLazyCachedBool(busNode, nameof(DHCPEnabled));
      this.minimumAvailableAddress = CreateLazyCachedInt(busNode, nameof(MinimumAvailableAddress));
      this.maximumAvailableAddress = CreateLazyCachedInt(busNode, nameof(MaximumAvailableAddress));
      // Bus.Type returns this value whenever a model is present, so it decides whether
      // AddChildDevice accepts children.
      this.type = CreateLazyCachedEnumWithSet(busNode, nameof(Type));
      this.physicalAddress = CreateLazyCachedString(busNode, nameof(PhysicalAddress));
      // Created as nullable so an absent network address range yields null instead of failing.
      this.minimumAvailableNetworkAddress = CreateLazyCachedNullableInt(busNode, nameof(MinimumAvailableNetworkAddress));
      this.maximumAvailableNetworkAddress = CreateLazyCachedNullableInt(busNode, nameof(MaximumAvailableNetworkAddress));
      this.networkAddress = CreateLazyCachedNullableInt(busNode, nameof(NetworkAddress));
      // CommunicationOption, BaudRate, Class and PhysicalAddressType are exposed as non-nullable
      // enums although the data may lack them, so reading them on older data depends on how
      // MemberAs handles an absent value.
      this.communicationOption = CreateLazyCachedEnumWithSet(busNode, nameof(CommunicationOption));
      this.baudRate = CreateLazyCachedEnumWithSet(busNode, nameof(BaudRate));
      this.@class = CreateLazyCachedEnumWithSet(busNode, nameof(Class));
      // Paired with Class below; the Bus type fallback uses the object's own instance, not this
      // model value.
      this.instance = CreateLazyCachedInt(busNode, nameof(Instance));
      this.physicalAddressType = CreateLazyCachedEnumWithSet(busNode, nameof(PhysicalAddressType));
      // The N2 range is separate from the fieldbus range read above; both can be present on one
      // node and neither bounds the other here.
      this.n2MinimumAvailableAddress = CreateLazyCachedNullableInt(busNode, nameof(N2MinimumAvailableAddress));
      this.n2MaximumAvailableAddress = CreateLazyCachedNullableInt(busNode, nameof(N2MaximumAvailableAddress));
      // Name and Description are read as given, including any translation the base class applies
      // through the feature.
      this.name = CreateLazyCachedString(busNode, nameof(Name));
      this.description = CreateLazyCachedString(busNode, nameof(Description));
    }
  }
}
