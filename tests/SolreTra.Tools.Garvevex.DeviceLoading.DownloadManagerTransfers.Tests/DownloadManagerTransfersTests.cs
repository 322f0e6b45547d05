/*
 * Runs download manager read and write jobs through a Bus against a local controller server, which
 * each test instance starts and Dispose stops. Connect logs in over HTTPS and makes that session
 * the adapter's default context. It then registers the download manager transfer handlers so the
 * bus can take the schedule requests. Progress reports are collected for the assertions, and
 * read-back bytes are compared with those written.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net.Http;
using System.Threading;
using System.Threading.Tasks;
using System.Xml.Linq;
using ControllerStandIn;
using Garvevex.Components.Soap;
using Microsoft.Extensions.Logging.Abstractions;
using SolreTra.Tools.Garvevex.DeviceLoading.DownloadManagerTransfers;
using SolreTra.Tools.Garvevex.DeviceLoading.DownloadManagerTransfers.Requests;
using SolreTra.Tools.Garvevex.DeviceMessaging;
using SolreTra.Tools.Garvevex.DeviceMessaging.Soap;
using SolreTra.Tools.Switchboard;
using Xunit;

// The file transfers of 052 through the supervisor's download manager of the controller stand-in (on 127.0.0.1, a free port).
public sealed class DownloadManagerTransfersTests : IDisposable
{
    static readonly GarvevexDevice Supervisor = new GarvevexDevice("SITE", "NAE1");
    /// <summary>
    /// The third argument is the device's MAC, as the MAC 99 case below shows; 4 is the MAC of the
    /// device the server answers for.
    /// </summary>
    static readonly MstpDevice Ahu = new MstpDevice(Supervisor, 1, 4);
    /// <summary>
    /// Port 0 lets the server choose the port, which Connect reads back through server.Port. The
    /// device table comes from devices.xml beside the test binaries, and LoadOrCreate reuses the
    /// certificate file in the temp folder across runs.
    /// </summary>
    readonly ControllerServer server = new ControllerServer(
        DeviceTable.Load(XElement.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "devices.xml"))), 0,
        StandInCertificate.LoadOrCreate(Path.Combine(Path.GetTempPath(), "controller-stand-in-tests.pfx")));

    public void Dispose() => server.Dispose();

    /// <summary>
    /// Report may be called from other threads, so each addition takes the list's lock.
    /// </summary>
    class Collect<T> : IProgress<T> { public readonly List<T> Seen = new List<T>(); public void Report(T value) { lock (Seen) Seen.Add(value); } }

    async Task<Bus> Connect()
    {
        var adapter = new GarvevexSoapAdapter(NullLogger.Instance, new SoapClient(new HttpClient(new HttpClientHandler()), NullLogger.Instance));
        // The login result becomes the default context for later calls, so it must be set before
        // the bus sends anything.
        adapter.UseDefaultContext(await adapter.Login(GarvevexSoapAdapter.CreateHttpsWebServicePrefix("127.0.0.1", (ushort)server.Port), "operator", "Stand-in#1", CancellationToken.None));
        var bus = new Bus(adapter, NullLoggerFactory.Instance);
        // Without this registration the bus has no handler for the schedule requests submitted
        // below.
        bus.RegisterDownloadManagerTransfers();
        return bus;
    }

    [Fact]
    public async Task ABackgroundWriteJobSendsItsFilesWithProgressAndTheyReadBack()
    {
        var bus = await Connect();
        // 600 bytes of varying values (i × 7, wrapping at 256), so a transfer that drops, repeats
        // or reorders bytes fails the comparison at the end.
        var moi = Enumerable.Range(0, 600).Select(i => (byte)(i * 7)).ToArray();
        var resource = new byte[] { 1, 2, 3 };
        var progress = new Collect<FileProgressUpdate>();
        var write = new ScheduleDownloadManagerWriteJobs { PollInterval = 10, Progress = progress };
        // Each file is given as a factory that returns a new stream, not as an open stream.
        write.AddJob(new DownloadManagerBackgroundWriteJob("MS-FEC1610-0", Ahu, (FileOid.Moi, () => new MemoryStream(moi)), (FileOid.Resource, () => new MemoryStream(resource))));

        // One job was added, so exactly one result is expected.
        var result = (await bus.Submit(write, CancellationToken.None)).Single();

        Assert.Equal(DownloadManagerJobResult.JobSummary.Complete, result.Summary);
        Assert.Contains(progress.Seen, p => p.Status == FileProgressUpdate.FileProgressStatus.InProgress);
        Assert.Contains(progress.Seen, p => p.DeviceCompletedSuccessfully);
        var readBack = new Dictionary<FileOid, byte[]>();
        // The callback keeps each completed file's bytes, keyed by file; it casts the stream it
        // gets to MemoryStream.
        var read = new ScheduleDownloadManagerReadJobs { PollInterval = 10, FileCompleteCallback = (device, file, stream) => readBack[file] = ((MemoryStream)stream).ToArray() };
        read.AddJob(new DownloadManagerReadJob("MS-FEC1610-0", Ahu, FileOid.Moi));
        await bus.Submit(read, CancellationToken.None);
        Assert.Equal(moi, readBack[FileOid.Moi]);
    }

    [Fact]
    public async Task JobsOfALowerPriorityStillRunAfterAWholePriorityLevelFailsToStart()
    {
        var bus = await Connect();
        var read = new ScheduleDownloadManagerReadJobs { PollInterval = 10 };
        read.AddJob(new DownloadManagerReadJob("MS-FEC1610-0", Ahu, FileOid.Moi) { Priority = 3 });
        // No device answers at MAC 99, so this level's only session is refused at its start.
        read.AddJob(new DownloadManagerReadJob("MS-FEC1610-0", new MstpDevice(Supervisor, 1, 99), FileOid.Moi) { Priority = 2 });
        // Kept in a variable so its result can be found among the three by reference.
        var last = new DownloadManagerReadJob("MS-FEC1610-0", new MstpDevice(Supervisor, 1, 7), FileOid.Moi) { Priority = 1 };
        read.AddJob(last);

        var results = (await bus.Submit(read, CancellationToken.None)).ToList();

        // The failed level still yields a result for its job, and the lower level 1 still runs to
        // completion.
        Assert.Equal(3, results.Count);
        Assert.Equal(DownloadManagerJobResult.JobSummary.Complete, results.Single(r => r.Job == last).Summary);
    }
}
