/*
 * Drives the MCE command engine adapter end to end. Each test builds a fresh
 * GarvevexCommandEngineAdapter over ManagedMceNativeMethods, which is loaded from devices.xml,
 * connects it and wraps it in a Bus. It then submits reads, writes, commands or a discovery for
 * device 4. Successful writes and commands are checked by reading the affected property back
 * through the same bus. Refusals are checked by the exception type and by the property id or error
 * code it carries.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Threading;
using System.Threading.Tasks;
using System.Xml.Linq;
using ControllerStandIn;
using MceStandIn;
using Microsoft.Extensions.Logging.Abstractions;
using SolreTra.Tools.Garvevex.DataTypes;
using SolreTra.Tools.Garvevex.DeviceMessaging.Requests;
using SolreTra.Tools.Switchboard;
using Xunit;

namespace SolreTra.Tools.Garvevex.DeviceMessaging.Mce.Tests
{
    /// <summary>The reads, writes and commands of the MCE adapter (056) with the managed engine
    /// stand-in in place of the native DLL, through the bus as 001 (ModMulticast) uses it.</summary>
    public class MceJobsTests
    {
        // A field device reached directly over BACnet/IP, without a supervisor.
        static readonly MstpDevice Ahu = new MstpDevice(4);

        /// <summary>
        /// Each call loads its own device table and adapter, so no test depends on what another
        /// left behind. Connect is awaited before the Bus is created, so the bus is only ever
        /// handed a connected adapter.
        /// </summary>
        static async Task<Bus> Connect()
        {
            var table = DeviceTable.Load(XElement.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "devices.xml")));
            var adapter = new GarvevexCommandEngineAdapter(new ManagedMceNativeMethods(table, "SITE:NAE1"), NullLoggerFactory.Instance,
                IPAddress.Loopback, GarvevexCommandEngineAdapter.BACnetDefaultUdpPort, null, 0);
            await adapter.Connect(CancellationToken.None);
            return new Bus(adapter, NullLoggerFactory.Instance);
        }

        [Fact]
        public async Task Written_properties_are_read_back()
        {
            var bus = await Connect();
            // A successful write returns true. The read that follows asks for property 77
            // alongside 65530, so one round trip checks both a stored value and the written one.
            Assert.True(await bus.Submit(new WritePropertyMultiple(Ahu.DeviceObject, new Dictionary<uint, IDataTypeValue> { { 65530, new UnsignedLong(3003) } }), CancellationToken.None));
            var read = await bus.Submit(new ReadPropertyMultiple(Ahu.DeviceObject, 77, 65530), CancellationToken.None);
            Assert.Equal("AHU-1", read[Ahu.DeviceObject][77].ToString());
            // WrapAsType reads the same entry as a uint, so the 3003 written as an UnsignedLong
            // must come back as 3003u.
            Assert.Equal(3003u, read.WrapAsType<uint>(Ahu.DeviceObject, 65530).Value);
        }

        [Fact]
        public async Task Command_5651_activates_the_controller()
        {
            var bus = await Connect();
            await bus.Submit(SendCommand.UserCommand(Ahu.DeviceObject, 5651), CancellationToken.None);
            var status = (await bus.Submit(new ReadPropertyMultiple(Ahu.DeviceObject, 847), CancellationToken.None))[Ahu.DeviceObject][847];
            // The raw value of property 847 is an EnumMember, and ToJalberioSystemStatus maps it
            // to the status enum compared here.
            Assert.Equal(JalberioSystemStatus.Operational, ((EnumMember)status).ToJalberioSystemStatus());
        }

        [Fact]
        public async Task Discovery_runs_on_the_engine_network()
        {
            var bus = await Connect();
            var found = await bus.Submit(new DeviceDiscovery(null, 1, 10), CancellationToken.None);
            // Discovery with a null supervisor runs on the engine's own network. Results are
            // ordered by MAC address, so the comparison with devices 4 and 7 does not depend on
            // the order the engine reports them.
            Assert.Equal(new[] { Ahu, new MstpDevice(7) }, found.Select(d => d.AsMstpDevice()).OrderBy(d => d.MacAddress));
        }

        [Fact]
        public async Task A_refused_write_names_the_failed_property()
        {
            var bus = await Connect();
            // The write of property 4242 must throw rather than return false, and the exception
            // must name 4242 as the failed property.
            var e = await Assert.ThrowsAsync<WriteFailedException>(() => bus.Submit(new WritePropertyMultiple(Ahu.DeviceObject, new Dictionary<uint, IDataTypeValue> { { 4242, new UnsignedLong(1) } }), CancellationToken.None));
            Assert.Equal(4242u, e.FailedProperty);
        }

        [Fact]
        public async Task A_read_of_an_unknown_device_gives_no_data()
        {
            var bus = await Connect();
            var unknown = new MstpDevice(99).DeviceObject;
            var read = await bus.Submit(new ReadPropertyMultiple(unknown, 77, 28), CancellationToken.None);
            // The read itself completes. Only indexing the result by the unknown device throws
            // NoDataException.
            Assert.Throws<NoDataException>(() => read[unknown]);
        }

        [Fact]
        public async Task A_command_the_device_lacks_fails_with_its_code()
        {
            var bus = await Connect();
            var e = await Assert.ThrowsAsync<CommandFailedException>(() => bus.Submit(SendCommand.UserCommand(Ahu.DeviceObject, 4711), CancellationToken.None));
            // The command is refused with an exception whose ErrorCode must equal
            // DeviceTable.UnsupportedCommand.
            Assert.Equal(DeviceTable.UnsupportedCommand, e.ErrorCode);
        }
    }
}
