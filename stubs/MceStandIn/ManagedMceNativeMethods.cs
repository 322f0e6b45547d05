// Stand-in for the native Garvevex command engine, SolreTra.Garvevex.Communication.BACnetIP.dll,
// that 056 loads through kernel32: a managed IMceNativeMethods that answers the same XML documents
// from the controller stand-in's DeviceTable. The field devices it reaches without a supervisor
// ("/$MSTP:...") are those the table holds under one supervisor; the pseudo-device BIP answers the
// connection commands itself (167 connect, 168 disconnect, 213 status) and passes the others on.
using System.Xml.Linq;
using ControllerStandIn;
using SolreTra.Tools.Garvevex.DataTypes;
using SolreTra.Tools.Garvevex.DataTypes.Serializers;
using SolreTra.Tools.Garvevex.DeviceMessaging.Mce;

namespace MceStandIn
{
    public class ManagedMceNativeMethods : IMceNativeMethods
    {
        const string Engine = "BIP:BIP";
        static readonly XNamespace Core = XmlSerializingExtensions.CoreNamespace;
        readonly DeviceTable table;
        readonly string network;
        bool started;
        ConnectionStatus status = ConnectionStatus.Disconnected;

        /// <param name="table">The devices.</param>
        /// <param name="network">The supervisor reference whose trunks this engine reaches, e.g. "SITE:NAE1".</param>
        public ManagedMceNativeMethods(DeviceTable table, string network)
        {
            this.table = table;
            this.network = network;
        }

        public int MceStartup(ushort productType)
        {
            // 1: already in use, as the engine answers a second start.
            if (started)
                return 1;
            started = true;
            return 0;
        }

        public int MceShutdown()
        {
            started = false;
            return 0;
        }

        public string SendCommand(string reference, string inputXml)
        {
            var command = XElement.Parse(inputXml);
            try
            {
                if (reference != Engine)
                    return table.Command(reference, command, network).ToString();
                switch ((uint?)command.Attribute("id"))
                {
                    case 167:
                        status = ConnectionStatus.Connected;
                        return Reply();
                    case 168:
                        status = ConnectionStatus.Disconnected;
                        return Reply();
                    case 213:
                        return Reply(new List(new IDataTypeValue[] { new EnumMember((uint)status), new EnumMember(0), new EnumMember(0), Null.Instance, Null.Instance }));
                    default:
                        return table.Command(network, command).ToString();
                }
            }
            catch (DeviceTableException e)
            {
                return new XElement(Core + "command", new XElement(Core + "error", new XAttribute("code", e.Code))).ToString();
            }
        }

        static string Reply(params IDataTypeValue[] values) =>
            new XElement(Core + "command", new XElement(Core + "parameters",
                System.Linq.Enumerable.Select(values, v => new XElement(Core + "parameter", new XElement(Core + "data", v.AsXml()))))).ToString();

        public string ReadAttributes(string inputXml)
        {
            return table.Read(XElement.Parse(inputXml), network, unknownAsError: true).ToString();
        }

        public string WriteAttributes(string inputXml)
        {
            try
            {
                return table.Write(XElement.Parse(inputXml), network).ToString();
            }
            catch (DeviceTableException e)
            {
                return new XElement("WritePropertyMultipleResult", new XElement("StatusCode", e.Code), new XElement("FailedObject", e.Reference),
                    new XElement("FailedProperty", e.Property), new XElement("FailedIndex", 0)).ToString();
            }
        }

        public void Dispose() => MceShutdown();
    }
}
