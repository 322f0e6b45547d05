// Stand-in for the native MCE (message conversion engine) DLLs that the data-access layer loads
// with LoadLibrary: bipmce.dll (class BacnetIpAdapter), bluetoothmce.dll (BluetoothAdapter) and
// cctsimmce.dll (SimulationMceAdapter). Off Windows the layer's MceAdapter takes the class of the
// same name from this assembly and calls the DLL's exports (fnCCTMCEStartup, fnReadAttributes,
// fnWriteAttributes, fnSendCommandnew, fnMCEShutdown) as methods with the same XML in and out.
// It answers from the controller stand-in's DeviceTable, loaded from devices.xml in the assembly
// path given at start-up: field devices ("/$MSTP:...") are those the table holds under its first
// supervisor. The engine answers the network commands itself (167 connect, 168 disconnect,
// 213 status); device discovery (671-673) runs on the connected trunk.
using System;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using ControllerStandIn;
using SolreTra.Tools.Garvevex.DataTypes.Serializers;

namespace NativeMce
{
    public abstract class MceEngine
    {
        const int ENotStarted = unchecked((int)0x80004005);
        static readonly XNamespace Core = "http://solretra.com/GarvevexIII/2002/3/Core";
        DeviceTable table;
        string network;
        uint connected;
        ushort trunk;

        public int fnCCTMCEStartup(string appsPath, string moiPath, ushort productType)
        {
            string file = Path.Combine(appsPath, "devices.xml");
            if (!File.Exists(file))
                return 2;
            table = DeviceTable.Load(XElement.Load(file));
            network = table.Children("").Select(o => o.Reference).FirstOrDefault();
            return 0;
        }

        public int fnMCEShutdown()
        {
            table = null;
            connected = 0;
            return 0;
        }

        public int fnReadAttributes(string inXml, out string outXml)
        {
            outXml = null;
            if (table == null)
                return ENotStarted;
            XElement items = InCore(inXml);
            foreach (var item in items.Elements())
                item.SetAttributeValue("reference", Device((string)item.Attribute("reference"), false));
            outXml = Plain(table.Read(items, network, unknownAsError: true));
            return 0;
        }

        public int fnWriteAttributes(string inXml, out string outXml)
        {
            outXml = null;
            if (table == null)
                return ENotStarted;
            try
            {
                XElement objects = InCore(inXml);
                foreach (var obj in objects.Elements())
                    obj.SetAttributeValue("ref", Device((string)obj.Attribute("ref"), false));
                outXml = Plain(table.Write(objects, network));
            }
            catch (DeviceTableException e)
            {
                outXml = new XElement("WritePropertyMultipleResult", new XElement("StatusCode", e.Code), new XElement("FailedObject", e.Reference),
                    new XElement("FailedProperty", e.Property), new XElement("FailedIndex", 0)).ToString();
            }
            return 0;
        }

        public int fnSendCommandnew(string inXml, bool useDictionary, string reference, out string outXml)
        {
            outXml = null;
            if (table == null)
                return ENotStarted;
            XElement command = InCore(inXml);
            uint id = (uint?)command.Attribute("userId") ?? (uint)command.Attribute("id");
            try
            {
                switch (id)
                {
                    case 167:
                        // Connect: parameter 5 names the trunk the devices are on; over BACnet/IP (parameter 1 = 3) the
                        // network number of the router (parameter 10) does: network N is trunk N of the table.
                        var parameters = command.Descendants(Core + "data").Select(d => d.Elements().First()).ToList();
                        int at = parameters.Count > 9 && parameters[0].Value == "3" ? 9 : 4;
                        trunk = parameters.Count > at ? ushort.Parse(parameters[at].Value) : (ushort)0;
                        connected = 1;
                        outXml = Status();
                        break;
                    case 168:
                        connected = 0;
                        outXml = Status();
                        break;
                    case 213:
                        outXml = Status();
                        break;
                    case 671:
                    case 672:
                    case 673:
                        if (!command.Descendants(Core + "parameter").Any())
                            command.Add(new XElement(Core + "parameters", new XElement(Core + "parameter",
                                new XElement(Core + "data", new XElement(Core + "unsignedLong", trunk)))));
                        outXml = Plain(Answer(command, table.Command(network, command)));
                        break;
                    default:
                        // A device runs its commands whatever object of it they are sent to; the engine's own
                        // download manager ("Bluetooth DL.DownloadManager") is that of the supervisor.
                        outXml = Plain(Answer(command, table.Command(reference.EndsWith("DL.DownloadManager") ? network : Device(reference, true), command, network)));
                        break;
                }
            }
            catch (DeviceTableException e)
            {
                outXml = Plain(Answer(command, new XElement("command", new XElement("error", new XAttribute("code", e.Code)))));
            }
            return 0;
        }

        /// <summary>A command's answer carries the command's id (or user id).</summary>
        static XElement Answer(XElement command, XElement reply)
        {
            foreach (var name in new[] { "id", "userId" })
                if (command.Attribute(name) != null && reply.Attribute("id") == null && reply.Attribute("userId") == null)
                    reply.SetAttributeValue(name, command.Attribute(name).Value);
            return reply;
        }

        /// <summary>
        /// The table's form of a field device reference "/$MSTP:trunk:address:class:instance": the
        /// address is the MAC ("mac.router" keeps the MAC; "i.N" is the device of the connected trunk whose
        /// object identifier has instance N); a command goes to the device object (class 8, instance 4194303).
        /// </summary>
        string Device(string reference, bool deviceObject)
        {
            string[] parts = reference == null ? new string[0] : reference.Split(':');
            int at = Array.IndexOf(parts, parts.FirstOrDefault(p => p.EndsWith("/$MSTP")));
            // "/$MSTP:1:7" names the field device itself: its device object.
            if (at >= 0 && parts.Length == at + 3)
                return Device(reference + ":8:4194303", true);
            if (at < 0 || parts.Length < at + 5)
                return reference;
            string address = parts[at + 2];
            if (address.StartsWith("i."))
            {
                // By instance the device is found on the connected trunk (over BACnet/IP: the router's network):
                // the device object (MAC 0-255) whose object identifier has that instance.
                var device = Enumerable.Range(0, 256).Select(m => Object(network + "/$MSTP:" + trunk + ":" + m + ":8:4194303")).FirstOrDefault(o => o != null
                    && o.Properties.TryGetValue(DeviceTable.ObjectIdentifier, out var id) && id.AsXml().Value == address.Substring(2));
                if (device != null)
                {
                    parts[at + 1] = trunk.ToString();
                    address = device.Reference.Substring(device.Reference.IndexOf("/$MSTP:") + 7).Split(':')[1];
                }
            }
            address = address.Split('.')[0];
            string head = string.Join(":", parts.Take(at + 2));
            return deviceObject ? head + ":" + address + ":8:4194303" : head + ":" + address + ":" + parts[at + 3] + ":" + parts[at + 4];
        }

        DeviceObject Object(string reference)
        {
            try { return table.Find(reference); }
            catch (DeviceTableException) { return null; }
        }

        /// <summary>The network status: connected (1) or not (0), detail, trunk type, network number, MAC.</summary>
        string Status()
        {
            return new XElement("command", new XAttribute("id", 213), new XElement("parameters", new XElement("parameter", new XElement("data",
                new XElement("list",
                    new XElement("listElement", new XElement("enum", connected)),
                    new XElement("listElement", new XElement("enum", 0)),
                    new XElement("listElement", new XElement("enum", 0)),
                    new XElement("listElement", new XElement("unsignedLong", trunk)),
                    new XElement("listElement", new XElement("unsignedLong", 0))))))).ToString();
        }

        static XElement InCore(string xml)
        {
            var element = XElement.Parse(xml);
            foreach (var e in element.DescendantsAndSelf())
                e.Name = Core + e.Name.LocalName;
            return element;
        }

        static string Plain(XElement element)
        {
            foreach (var e in element.DescendantsAndSelf())
            {
                e.Name = e.Name.LocalName;
                e.Attributes().Where(a => a.IsNamespaceDeclaration).Remove();
            }
            return element.ToString(SaveOptions.DisableFormatting);
        }
    }

    /// <summary>bipmce.dll</summary>
    public class BacnetIpAdapter : MceEngine { }

    /// <summary>bluetoothmce.dll</summary>
    public class BluetoothAdapter : MceEngine { }

    /// <summary>cctsimmce.dll</summary>
    public class SimulationMceAdapter : MceEngine { }
}
