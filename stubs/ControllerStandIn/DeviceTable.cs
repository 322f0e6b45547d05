// Stand-in for the building controllers and supervisors that the device messaging parts (054-059)
// talk to: an in-memory table of devices, their objects and properties, and the users who may
// log in. It answers the request documents of 059 (items, objects, command) from what it holds,
// so that what is written is read back and a command changes state. The SOAP server of this
// folder and the managed MCE of stubs/MceStandIn share it; other stand-ins may too.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Security.Cryptography;
using System.Text;
using System.Xml.Linq;
using SolreTra.Tools.Garvevex.DataTypes;
using SolreTra.Tools.Garvevex.DataTypes.Serializers;

namespace ControllerStandIn
{
    /// <summary>A device refused a request: unknown object, property or command, or bad credentials.</summary>
    public class DeviceTableException : Exception
    {
        public DeviceTableException(uint code, string message, string reference = null, uint property = 0) : base(message)
        {
            Code = code;
            Reference = reference;
            Property = property;
        }

        public uint Code { get; }
        public string Reference { get; }
        public uint Property { get; }
    }

    /// <summary>One object of a device: its reference, the navigation data and its properties.</summary>
    public class DeviceObject
    {
        public string Reference { get; set; }
        public string Type { get; set; }
        public string ClassId { get; set; }
        public string Name { get; set; }
        public Dictionary<uint, IDataTypeValue> Properties { get; } = new Dictionary<uint, IDataTypeValue>();
    }

    public partial class DeviceTable
    {
        // Error codes the table answers with: an unknown object as 059 reads it (object-level),
        // the others are BACnet's; a refused login has none.
        public const uint UnknownObject = 33055, UnknownProperty = 32, UnsupportedCommand = 45, InvalidCredentials = 0;
        // Property ids: BACnet ones and those the code reads by number.
        public const uint Description = 28, FirmwareRevision = 44, ModelName = 70, ObjectIdentifier = 75, ObjectName = 77,
            SystemStatus = 847, BootVersion = 884, MacAddress = 2858, ControllerNumber = 6056, NewInstanceNumber = 65530,
            IpAddress = 1135, DhcpEnabled = 1138;
        // The model number is read by position only (command 678, discovery): the table keeps it under its own id.
        public const uint ModelNumber = 1000000;
        // Command 678 answers these properties in this order (0: nothing); the positions follow
        // HandleGetControllerInformation (054): 21 controller number, 27-30 ACS, DMCS, standard, bus mode;
        // 22-26 an IP controller's DHCP, address, mask and router as 001 (ClsControllerInfo, IP layout) reads them.
        static readonly uint[] ControllerInformationLayout =
        {
            ObjectName, Description, ModelNumber, FirmwareRevision, BootVersion, 0, 0, 0, 0, 0, ObjectIdentifier, 0, 0, 0, 0,
            SystemStatus, 0, 0, 0, 0, 0, ControllerNumber, DhcpEnabled, 0, IpAddress, 1136, 1137, 4128, 4129, 3671, 4400,
        };
        // A device whose bus mode is an enum other than 1 (FC bus native) answers ACS, DMCS, standard
        // and bus mode from position 21 (054 reads them there, 001 as its MSTP layout).
        static readonly uint[] FcBusNativeLayout = ControllerInformationLayout.Take(21).Concat(new uint[] { 4128, 4129, 3671, 4400 }).ToArray();
        const uint ActivateFiles = 5651, GetControllerInformation = 678,
            StartDiscovery = 671, CancelDiscovery = 672, GetDiscoveredList = 673;
        const uint Operational = 6;

        static readonly XNamespace Core = XmlSerializingExtensions.CoreNamespace;
        readonly object gate = new object();
        readonly Dictionary<string, DeviceObject> objects = new Dictionary<string, DeviceObject>();
        readonly Dictionary<string, (int Id, string Password)> users = new Dictionary<string, (int, string)>();
        readonly Dictionary<string, string> tokens = new Dictionary<string, string>();
        readonly HashSet<string> runningDiscoveries = new HashSet<string>();

        /// <summary>Loads a table from its XML: user elements (name, id, password) and object elements
        /// (ref, type, classid, name) holding property elements (id) with one Core data type value; the classes its devices
        /// know (a Core objectClasses element, as a class cache) read the object files written to them.</summary>
        public static DeviceTable Load(XElement root)
        {
            var table = new DeviceTable();
            foreach (var user in root.Elements("user"))
                table.users[(string)user.Attribute("name")] = ((int)user.Attribute("id"), (string)user.Attribute("password"));
            table.classes = root.Element(Core + "objectClasses");
            foreach (var o in root.Elements("object"))
            {
                var obj = new DeviceObject { Reference = (string)o.Attribute("ref"), Type = (string)o.Attribute("type"), ClassId = (string)o.Attribute("classid"), Name = (string)o.Attribute("name") };
                foreach (var p in o.Elements("property"))
                    obj.Properties[(uint)p.Attribute("id")] = p.Elements().First().ToDataTypeValue();
                table.objects[obj.Reference] = obj;
            }
            return table;
        }

        /// <summary>Logs a user in with the plain password or (legacy login) its base64 SHA1 hash.</summary>
        public (int UserId, string Token) Login(string userName, string password, bool hashed = false)
        {
            lock (gate)
            {
                if (userName == null || !users.TryGetValue(userName, out var user)
                    || (hashed ? Sha1Base64(user.Password) : user.Password) != password)
                    throw new DeviceTableException(InvalidCredentials, "Invalid Credentials");
                var token = Guid.NewGuid().ToString("N");
                tokens[token] = userName;
                return (user.Id, token);
            }
        }

        public bool IsLoggedIn(string token) { lock (gate) return token != null && tokens.ContainsKey(token); }

        public void Logout(string token) { lock (gate) tokens.Remove(token ?? ""); }

        static string Sha1Base64(string text)
        {
            using (var sha = SHA1.Create())
                return System.Convert.ToBase64String(sha.ComputeHash(Encoding.UTF8.GetBytes(text)));
        }

        /// <summary>Finds an object. A reference that starts with "/" (a field device reached without a
        /// supervisor) is looked up under <paramref name="localSupervisor"/>.</summary>
        public DeviceObject Find(string reference, string localSupervisor = null)
        {
            var key = reference != null && reference.StartsWith("/") && localSupervisor != null ? localSupervisor + reference : reference;
            lock (gate)
            {
                if (key == null || !objects.TryGetValue(ByInstance(key), out var obj))
                    throw new DeviceTableException(UnknownObject, "Unknown object " + reference, reference);
                return obj;
            }
        }

        /// <summary>A BACnet/IP device named by its instance ("/$MSTP:trunk:i.N:...") is the device on that trunk
        /// whose object identifier has instance N: the key under its MAC address (the key itself when none has).</summary>
        string ByInstance(string key)
        {
            int at = key.IndexOf(":i."), end = at < 0 ? -1 : key.IndexOf(':', at + 3);
            if (at < 0 || key.LastIndexOf("/$MSTP:", at) < 0)
                return key;
            string head = key.Substring(0, at + 1), instance = end < 0 ? key.Substring(at + 3) : key.Substring(at + 3, end - at - 3);
            var device = objects.Values.FirstOrDefault(o => o.Reference.StartsWith(head) && o.Reference.EndsWith(":8:4194303")
                && o.Properties.TryGetValue(ObjectIdentifier, out var id) && id is BACoid oid && oid.Instance.ToString() == instance);
            return device == null ? key : head + device.Reference.Substring(head.Length).Split(':')[0] + (end < 0 ? "" : key.Substring(end));
        }

        bool Exists(string reference, string localSupervisor)
        {
            try { Find(reference, localSupervisor); return true; }
            catch (DeviceTableException) { return false; }
        }

        /// <summary>The objects directly below a reference ("" gives the supervisors), for navigation views.</summary>
        public IEnumerable<DeviceObject> Children(string reference)
        {
            lock (gate)
                return objects.Values.Where(o => o.Type != null && (reference == "" ? !o.Reference.Contains("/") : o.Reference.StartsWith(reference + "/")
                    && o.Reference.IndexOf('/', reference.Length + 1) < 0)).ToList();
        }

        /// <summary>Answers an items document (059 ReadPropertyMarshaller) with the values held. An unknown
        /// object throws, or with <paramref name="unknownAsError"/> gets the error on its first property.</summary>
        public XElement Read(XElement items, string localSupervisor = null, bool unknownAsError = false)
        {
            var ns = items.Name.Namespace;
            var result = new XElement(ns + "items");
            foreach (var item in items.Elements(ns + "item"))
            {
                var reference = (string)item.Attribute("reference");
                var ids = ((string)item.Attribute("propertyList") ?? "").Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries).Select(uint.Parse);
                var read = new XElement(Core + "object", new XAttribute("ref", reference));
                var obj = unknownAsError && !Exists(reference, localSupervisor) ? null : Find(reference, localSupervisor);
                lock (gate)
                    foreach (var id in obj == null ? ids.Take(1) : ids)
                        read.Add(new XElement(Core + "property", new XAttribute("id", id), obj != null && obj.Properties.TryGetValue(id, out var value)
                            ? new XElement(Core + "data", value.AsXml())
                            : new XElement(Core + "error", new XAttribute("code", obj == null ? UnknownObject : UnknownProperty))));
                result.Add(new XElement(ns + "item", read));
            }
            return result;
        }

        /// <summary>Stores an objects document (059 WritePropertyMarshaller). Only properties an object
        /// has can be written; nothing is stored when one of them is refused.</summary>
        public XElement Write(XElement objectsDocument, string localSupervisor = null)
        {
            var writes = new List<(DeviceObject, uint, IDataTypeValue)>();
            foreach (var o in objectsDocument.Elements(Core + "object"))
            {
                var reference = (string)o.Attribute("ref");
                var obj = Find(reference, localSupervisor);
                foreach (var p in o.Elements(Core + "property"))
                {
                    var id = (uint)p.Attribute("id");
                    lock (gate)
                        if (!obj.Properties.ContainsKey(id))
                            throw new DeviceTableException(UnknownProperty, $"Unknown property {id} of {reference}", reference, id);
                    writes.Add((obj, id, p.Element(Core + "data").Elements().First().ToDataTypeValue()));
                }
            }
            lock (gate)
                foreach (var (obj, id, value) in writes)
                {
                    // A device keeps a property's own type: a list written as a listof (001 writes its router so) stays a list.
                    obj.Properties[id] = value is ListOf items && obj.Properties[id] is List ? new List(items) : value;
                    // A device takes a new instance number (001 writes it as 65530) as the instance of its object identifier.
                    if (id == NewInstanceNumber && obj.Properties.TryGetValue(ObjectIdentifier, out var identifier) && identifier is BACoid oid)
                        obj.Properties[ObjectIdentifier] = new BACoid(oid.Class, (int)SolreTra.Tools.Garvevex.DataTypes.Convert.ChangeType<uint>(value));
                }
            return new XElement("WritePropertyMultipleResult", new XElement("StatusCode", 0));
        }

        /// <summary>Runs a command document (059 CommandMarshaller) on an object and answers its result
        /// parameters, or an error element for a command the object does not know.</summary>
        public XElement Command(string reference, XElement command, string localSupervisor = null)
        {
            var obj = Find(reference, localSupervisor);
            var id = (uint?)command.Attribute("userId") ?? (uint)command.Attribute("id");
            var parameters = command.Descendants(Core + "data").Select(d => d.Elements().First().ToDataTypeValue()).ToList();
            IEnumerable<IDataTypeValue> results;
            lock (gate)
            {
                switch (id)
                {
                    case ActivateFiles:
                        obj.Properties[SystemStatus] = new EnumMember((EnumSetId)25, Operational);
                        results = Enumerable.Empty<IDataTypeValue>();
                        break;
                    case GetControllerInformation:
                        results = (Value(obj, 4400) is EnumMember mode && mode.Member != 1 ? FcBusNativeLayout : ControllerInformationLayout).Select(p => Value(obj, p)).ToList();
                        break;
                    case GetCapabilities:
                    case StartSession:
                    case GetTrunkStatus:
                    case DownloadBlock:
                    case UploadBlock:
                    case DisconnectClient:
                        results = DownloadManager(reference, obj.Reference, id, parameters);
                        break;
                    case StartDiscovery:
                    case CancelDiscovery:
                    case GetDiscoveredList:
                        results = Discovery(obj.Reference, id, SolreTra.Tools.Garvevex.DataTypes.Convert.ChangeType<uint>(parameters[0]));
                        break;
                    default:
                        return new XElement(Core + "command", new XElement(Core + "error", new XAttribute("code", UnsupportedCommand)));
                }
            }
            return new XElement(Core + "command", new XElement(Core + "parameters",
                results.Select(v => new XElement(Core + "parameter", new XElement(Core + "data", v.AsXml())))));
        }

        static IDataTypeValue Value(DeviceObject obj, uint property) =>
            property != 0 && obj.Properties.TryGetValue(property, out var value) ? value : Null.Instance;

        /// <summary>Device discovery on a trunk of a supervisor: start marks it running; the first list
        /// reports it still running (1), the next one finished (0); cancel stops it. The list holds one
        /// entry per field device on the trunk, in the layout 001 (ModMain.GetDiscoveredDevices) and 054 read;
        /// a device that holds an IP address (a BACnet/IP controller) gives it with its DHCP setting.</summary>
        IEnumerable<IDataTypeValue> Discovery(string supervisor, uint command, uint trunk)
        {
            var key = supervisor + "/$MSTP:" + trunk + ":";
            if (command != GetDiscoveredList)
            {
                if (command == StartDiscovery) runningDiscoveries.Add(key); else runningDiscoveries.Remove(key);
                return Enumerable.Empty<IDataTypeValue>();
            }
            var running = runningDiscoveries.Remove(key);
            var devices = objects.Values.Where(o => o.Reference.StartsWith(key) && o.Reference.EndsWith(":8:4194303")).ToList();
            var entries = devices.Select(d => (IDataTypeValue)new List(new[]
            {
                Value(d, ObjectName), Null.Instance, Value(d, MacAddress), Value(d, ModelNumber), Value(d, SystemStatus),
                new UnsignedShort((ushort)trunk), Null.Instance, Null.Instance, Value(d, ObjectName), Value(d, ObjectIdentifier),
                Value(d, ControllerNumber), Value(d, DhcpEnabled), Null.Instance, Value(d, IpAddress), Value(d, ModelName), Null.Instance,
            }));
            return new IDataTypeValue[]
            {
                new EnumMember(running ? 1u : 0u), new UnsignedShort((ushort)trunk), new UnsignedShort((ushort)devices.Count), new List(entries),
            };
        }
    }
}
