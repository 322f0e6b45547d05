/*
 * Exercises the SOAP adapter over HTTPS against a ControllerServer built from devices.xml, using a
 * certificate kept in the temp directory. Each test logs in through Connect, installs the
 * resulting context as the adapter's default and submits jobs through a Bus. The jobs cover
 * discovery, the host and trunk queries, controller information, a property write and read, a user
 * command, a faulting read, and a file write and read through the download manager transfers.
 * Writes and commands are verified by reading back in the same session. Each test gets its own
 * server, disposed after it.
 */
using System;
using System.IO;
using System.Linq;
using System.Net.Http;
using System.Threading;
using System.Threading.Tasks;
using System.Xml.Linq;
using ControllerStandIn;
using Garvevex.Components.Soap;
using Microsoft.Extensions.Logging.Abstractions;
using SolreTra.Tools.Garvevex.DataTypes;
using SolreTra.Tools.Garvevex.DeviceLoading.DownloadManagerTransfers;
using SolreTra.Tools.Garvevex.DeviceLoading.DownloadManagerTransfers.Requests;
using SolreTra.Tools.Garvevex.DeviceMessaging;
using SolreTra.Tools.Garvevex.DeviceMessaging.Requests;
using SolreTra.Tools.Garvevex.DeviceMessaging.Soap;
using SolreTra.Tools.Switchboard;
using Xunit;

namespace SolreTra.Tools.Garvevex.DeviceMessaging.Soap.Tests
{
    /// <summary>The jobs of the SOAP adapter (057) against the controller stand-in over HTTPS, through
    /// the bus as 001 (ModMulticast) uses it.</summary>
    public sealed class SoapJobsTests : IDisposable
    {
        /// <summary>
        /// Supervisor identifies the host. Ahu is MAC 4 on trunk 1 beneath it. Discovered and
        /// queried results are compared against both.
        /// </summary>
        static readonly GarvevexDevice Supervisor = new GarvevexDevice("SITE", "NAE1");
        static readonly MstpDevice Ahu = new MstpDevice(Supervisor, 1, 4);
        /// <summary>
        /// Port 0 is passed and the tests read server.Port afterwards. The certificate is loaded
        /// from, or created at, a fixed temp path, so later runs can reuse the same file.
        /// </summary>
        readonly ControllerServer server = new ControllerServer(
            DeviceTable.Load(XElement.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "devices.xml"))), 0,
            StandInCertificate.LoadOrCreate(Path.Combine(Path.GetTempPath(), "controller-stand-in-tests.pfx")));

        public void Dispose() => server.Dispose();

        /// <summary>
        /// The password defaults to the one the server accepts, so most tests call Connect with no
        /// arguments. The wrong-password test passes another one and expects Login to throw before
        /// any Bus is made.
        /// </summary>
        async Task<Bus> Connect(string password = "Stand-in#1")
        {
            // As ModMulticast.ConnectViaPassthru_Async, on the stand-in's port.
            var handler = new HttpClientHandler { CheckCertificateRevocationList = false };
            var adapter = new GarvevexSoapAdapter(NullLogger.Instance, new SoapClient(new HttpClient(handler), NullLogger.Instance));
            // The HTTPS prefix targets loopback on the server's bound port. The context returned
            // by Login must become the default, because requests submitted later carry none.
            var context = await adapter.Login(GarvevexSoapAdapter.CreateHttpsWebServicePrefix("127.0.0.1", (ushort)server.Port), "operator", password, CancellationToken.None);
            adapter.UseDefaultContext(context);
            return new Bus(adapter, NullLoggerFactory.Instance);
        }

        [Fact]
        public async Task Login_with_a_wrong_password_is_refused()
        {
            await Assert.ThrowsAsync<InvalidCredentialsException>(() => Connect("wrong"));
        }

        [Fact]
        public async Task Discovery_finds_the_controllers_on_the_trunk()
        {
            var bus = await Connect();
            // ToList materialises the discovery once so it can be queried several times. The MACs
            // 4 and 7 are compared after sorting, so the order of reporting does not matter.
            var found = (await bus.Submit(new DeviceDiscovery(Supervisor, 1, 10), CancellationToken.None)).ToList();
            Assert.Equal(new uint[] { 4, 7 }, found.Select(d => d.MstpMacAddress).OrderBy(m => m));
            Assert.Equal(Ahu, found.Single(d => d.MstpMacAddress == 4).AsMstpDevice());
            // The entry for MAC 4 must equal Ahu and must report field controller model 5.
            Assert.Equal(5u, found.Single(d => d.MstpMacAddress == 4).FieldControllerModel);
        }

        [Fact]
        public async Task The_supervisor_and_its_trunks_are_found()
        {
            var bus = await Connect();
            Assert.Equal(Supervisor, await bus.Submit(new GetHostDevice(), CancellationToken.None));
            var trunk = (await bus.Submit(new GetAvailableTrunks(), CancellationToken.None)).Single();
            // Single requires exactly one trunk and throws if there are none or several. The tuple
            // then compares supervisor, trunk number 1 and trunk name in one assertion.
            Assert.Equal((Supervisor, (ushort)1, "FC Bus 1"), (trunk.Supervisor, trunk.TrunkNumber, trunk.TrunkName));
        }

        [Fact]
        public async Task Controller_information_and_properties_are_read()
        {
            var bus = await Connect();
            // AdditionalRead attaches a read of property 1138 to the information request, and its
            // outcome comes back in AdditionalReadResult.
            var info = await bus.Submit(new GetControllerInformation(Ahu) { AdditionalRead = new ReadPropertyMultiple(Ahu.DeviceObject, 1138) }, CancellationToken.None);
            Assert.Equal("MS-FEC1610-0", info.ModelName);
            Assert.Equal("10.1.0.2000", info.FirmwareVersion);
            Assert.Equal(1004u, info.ControllerNumber);
            Assert.Equal(FieldControllerBusMode.Wired, info.BusMode);
            Assert.True(info.AdditionalReadResult.WrapAsType<bool>(Ahu.DeviceObject, 1138).Value);
        }

        [Fact]
        public async Task Written_properties_are_read_back()
        {
            var bus = await Connect();
            var properties = new System.Collections.Generic.Dictionary<uint, IDataTypeValue> { { 65530, new UnsignedLong(2001) } };
            // Property 65530 is written as UnsignedLong 2001 and must read back as uint 2001.
            Assert.True(await bus.Submit(new WritePropertyMultiple(Ahu.DeviceObject, properties), CancellationToken.None));
            var read = await bus.Submit(new ReadPropertyMultiple(Ahu.DeviceObject, 65530), CancellationToken.None);
            Assert.Equal(2001u, read.WrapAsType<uint>(Ahu.DeviceObject, 65530).Value);
        }

        [Fact]
        public async Task Command_5651_activates_the_controller()
        {
            var bus = await Connect();
            await bus.Submit(SendCommand.UserCommand(Ahu.DeviceObject, 5651), CancellationToken.None);
            var status = (await bus.Submit(new ReadPropertyMultiple(Ahu.DeviceObject, 847), CancellationToken.None))[Ahu.DeviceObject][847];
            Assert.Equal(JalberioSystemStatus.Operational, ((EnumMember)status).ToJalberioSystemStatus());
        }

        [Fact]
        public async Task An_unknown_object_gives_a_soap_fault()
        {
            var bus = await Connect();
            var unknown = new MstpDevice(Supervisor, 1, 99);
            // MAC 99 is not in the table. Unlike the MCE adapter, which returns a result that
            // throws on lookup, this path throws SoapException from the read itself.
            await Assert.ThrowsAsync<SoapException>(() => bus.Submit(new ReadPropertyMultiple(unknown.DeviceObject, 77), CancellationToken.None));
        }
    
        [Fact]
        public async Task A_file_written_to_the_controller_is_read_back()
        {
            var bus = await Connect();
            // Registers the download manager transfer handlers on this bus before any download
            // manager job is submitted to it.
            bus.RegisterDownloadManagerTransfers();
            // Builds 700 bytes whose values wrap because the cast to byte keeps only the low 8
            // bits, so index 300 becomes 44. The same array is compared with what is read back.
            var code = Enumerable.Range(0, 700).Select(i => (byte)i).ToArray();
            // Both schedules use a short PollInterval of 10.
            var write = new ScheduleDownloadManagerWriteJobs { PollInterval = 10 };
            write.AddJob(new DownloadManagerLegacyWriteJob("MS-FEC1610-0", FileOid.MainCode, () => new MemoryStream(code), Ahu));
            // One job was added, so Single expects exactly one result, and its summary must be
            // Complete.
            Assert.Equal(DownloadManagerJobResult.JobSummary.Complete, (await bus.Submit(write, CancellationToken.None)).Single().Summary);

            byte[] readBack = null;
            // The callback gets the finished file as a stream and copies it out as a MemoryStream.
            // If the callback never fires, readBack stays null and the final equality fails.
            var read = new ScheduleDownloadManagerReadJobs { PollInterval = 10, FileCompleteCallback = (device, file, stream) => readBack = ((MemoryStream)stream).ToArray() };
            read.AddJob(new DownloadManagerReadJob("MS-FEC1610-0", Ahu, FileOid.MainCode));
            await bus.Submit(read, CancellationToken.None);
            Assert.Equal(code, readBack);
        }
    }
}
