/*
 * Forwards the data layer's reads, writes, commands and controller-info requests to a supervisor's
 * remote data access object, alongside the login and supervisor and trunk list calls. One lazily
 * created instance holds the chosen supervisor and trunk. Open stores them, and
 * GetConnectionStatus reports connected only once a supervisor reference has been stored. Reads
 * split each item's property list into attribute ids, and writes send all objects as one
 * serialized document.
 */
using System;
using System.Linq;
using System.Threading;
using SolreTra.Garvevex.DataAccess.DataTypes;
using SolreTra.GarvevexIII.DataAccessSupport;

namespace SolreTra.Garvevex.DataAccess.LocalRequests
{
    /// <summary>
    /// Reaches the field devices through a supervisor's web services (Ethernet pass-through).
    /// </summary>
    internal class WSAdapter : IServiceAdapter
    {
        private static WSAdapter instance;
        private readonly DataAccessRemote remote = new DataAccessRemote();

        private WSAdapter() { }

        internal static WSAdapter Instance
        {
            // Concurrent first calls may each build a WSAdapter, but only one is stored and every
            // caller gets that one.
            get { return LazyInitializer.EnsureInitialized(ref instance, () => new WSAdapter()); }
        }

        /// <summary>The supervisor trunk the devices are reached on.</summary>
        internal ushort DeviceTrunk { get; private set; } = 1;

        /// <summary>The supervisor the pass-through goes through.</summary>
        internal string SupervisorReference { get; private set; }

        /// <summary>Takes the supervisor and trunk of a pass-through connection.</summary>
        internal void Open(string supervisorReference, ushort trunk)
        {
            // Only the values are kept here; nothing is contacted, and until this runs the trunk
            // stays 1 and the status reads not connected.
            SupervisorReference = supervisorReference;
            DeviceTrunk = trunk;
        }

        internal void PerformPassthruLogin(string userName, string password, string address, string domain)
        {
            remote.PassthruLogin(address, null, string.IsNullOrEmpty(domain) ? userName : domain + "\\" + userName, password, GarvevexIII.Security.LoginScheme.Automatic);
        }

        internal UnprocessedXml GetSupervisorList(string host, string port, string userName, string password, Communication.LoginScheme scheme)
        {
            // The client's flag (001: true = HTTP) comes as Local, false as Domain: the login goes to the port given in that scheme.
            var uriScheme = scheme == Communication.LoginScheme.Local ? GarvevexIII.Security.LoginScheme.HTTP
                : scheme == Communication.LoginScheme.Domain ? GarvevexIII.Security.LoginScheme.HTTPS : GarvevexIII.Security.LoginScheme.Automatic;
            // An Undefined scheme falls through to Automatic.
            return new UnprocessedXml(remote.GetSupervisorList(host, port, userName, password, uriScheme));
        }

        internal UnprocessedXml GetSupervisorList()
        {
            return new UnprocessedXml(remote.GetSupervisorList());
        }

        internal UnprocessedXml GetSupervisorTrunkList(string supervisorReference)
        {
            return new UnprocessedXml(remote.GetSupervisorTrunkList(supervisorReference));
        }

        public UnprocessedXml ReadAttributes(GarvevexItems items)
        {
            var list = items.Cast<GarvevexItem>().ToList();
            // Each PropertyList is a space-separated list of ids, so "85 77" gives {85, 77} and
            // null gives an empty array. The reference and id arrays line up by index, and a
            // non-numeric token makes ushort.Parse throw FormatException.
            return new UnprocessedXml(remote.ReadAttributes(list.Select(i => i.ReferenceString).ToArray(), list.Select(i => (i.PropertyList ?? string.Empty).Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries).Select(ushort.Parse).ToArray()).ToArray()));
        }

        public string WriteAttributes(params ObjectInstance[] objsToWrite)
        {
            // References and the serialized objects keep the order of objsToWrite.
            return remote.WriteAttributes(objsToWrite.Select(o => o.ReferenceString).ToArray(), new GarvevexObjects(objsToWrite).Serialize());
        }

        public string SendCommand(string reference, string InXml)
        {
            return remote.SendCommand(reference, InXml);
        }

        public string GetControllerInfo(string reference, string InXml)
        {
            return remote.SendCommand_GetControllerInfo(reference, InXml);
        }

        /// <summary>Connected (1) once a supervisor is chosen, else not connected (0).</summary>
        public Command GetConnectionStatus()
        {
            // After Open("S1", 2) the list is 1, 0, 0, 2, 0; with no supervisor the first value is
            // 0.
            var status = new GarvevexList
            {
                new CustomSerializableGarvevexEnum((ushort)(string.IsNullOrEmpty(SupervisorReference) ? 0 : 1)),
                new CustomSerializableGarvevexEnum(0),
                new CustomSerializableGarvevexEnum(0),
                (uint)DeviceTrunk,
                (uint)0,
            };
            // The status list travels as the only parameter of a command carrying the
            // ConnectionStatus id.
            return new Command { ID = (ushort)Communication.CommunicationRequest.ConnectionStatus, Parameters = new[] { new CommandParameter { Value = status } } };
        }
    }
}
