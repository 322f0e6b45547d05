/*
 * Each test adds a device package for MS-FEC1610-0 to a package store and loads a CAF retargeted
 * to that model. It then logs in to the local controller server and lets LoadPlanner plan the CAF
 * for one field device. The first test submits the resulting schedule and checks that it completes
 * with progress; the second checks that a refused licence leaves an excuse and no jobs. The server
 * and the package store belong to the test instance, and Dispose releases both.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net.Http;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using System.Xml.Linq;
using ControllerStandIn;
using Garvevex.Components.Soap;
using Microsoft.Extensions.Logging.Abstractions;
using SolreTra.Tools.Garvevex.Applications.Controllers;
using SolreTra.Tools.Garvevex.DeviceLoading;
using SolreTra.Tools.Garvevex.DeviceLoading.DownloadManagerTransfers;
using SolreTra.Tools.Garvevex.DeviceMessaging;
using SolreTra.Tools.Garvevex.DeviceMessaging.Soap;
using SolreTra.Tools.Garvevex.Modeling.Control;
using SolreTra.Tools.Packaging.Licensing;
using SolreTra.Tools.Switchboard;
using Xunit;
using static BundleWriter;
using Bus = SolreTra.Tools.Switchboard.Bus;

// Plans and runs a download of a CAF to the stand-in's field device AHU-1 (MS-FEC1610-0 at ACS 3), as 001's ModMulticast does.
public sealed class LoadPlannerTests : IDisposable
{
    static readonly MstpDevice Ahu = new MstpDevice(new GarvevexDevice("SITE", "NAE1"), 1, 4);
    readonly ControllerServer server = new ControllerServer(
        DeviceTable.Load(XElement.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "devices.xml"))), 0,
        StandInCertificate.LoadOrCreate(Path.Combine(Path.GetTempPath(), "controller-stand-in-tests.pfx")));
    /// <summary>
    /// Plan adds a package before each load, so each test gets its own store.
    /// </summary>
    readonly Packages packages = new Packages();

    public void Dispose() { server.Dispose(); packages.Dispose(); }

    class Licences : ILicenseSource
    {
        public LicenseQueryStatus Answer;
        public LicenseQueryStatus CheckLicense(LicenseRequirement license) => Answer;
        public IEnumerable<LicenseQueryResult> GetAllLicenses() => Enumerable.Empty<LicenseQueryResult>();
    }

    /// <summary>
    /// Progress may be reported from other threads, hence the lock.
    /// </summary>
    class Collect<T> : IProgress<T> { public readonly List<T> Seen = new List<T>(); public void Report(T value) { lock (Seen) Seen.Add(value); } }

    /// <summary>
    /// The order matters: the package is added before Load and the CAF is read after it; transfers
    /// are registered on the bus before the planner uses it; and AddDevice and AddCaf come before
    /// CalculatePlan.
    /// </summary>
    async Task<(LoadPlanner, DevicePlan, Bus)> Plan(LicenseQueryStatus licence)
    {
        // The model and device version in the identifier and info.xml must match the device and
        // CAF for the planner to choose this package. Its licence entry is what Licences answers
        // for.
        packages.Add("fec1610", BundleWriter.Directory("",
            File(".identifier", "*domain=control\n*type=device\n*device-type=FEC\n*model=MS-FEC1610-0\n*device-family=65\n*device-version=3"),
            File(".timestamp", "637000000000000000"), File(".version", "3.0"), File(".license", "download = \"APLT\" @ \"3.0\";"),
            BundleWriter.Directory("info", File(".feature", "device-info"), File("info.xml",
                "<DeviceInfo><Device><ModelName>MS-FEC1610-0</ModelName><PortType set='1'>1</PortType><ACSVersion>3</ACSVersion><DMCSVersion>65</DMCSVersion>" +
                "<ClassWhenRoot set='1'>8</ClassWhenRoot><CanBeRootDevice>true</CanBeRootDevice></Device><TransferToDeviceType>1</TransferToDeviceType><Push><File id='3' strategy='caf-to-archive'/></Push><Pull/></DeviceInfo>"))));
        // The same version pair is passed to the CAF text below, so the CAF and the loaded
        // packages agree.
        var pm = packages.Load(versions: ("3", "10.4"));
        // The CAF text names FEC2611; the Replace retargets it to the model of the package added
        // above.
        var caf = new Caf(new MemoryStream(Encoding.UTF8.GetBytes(Packages.Caf("3", "10.4").Replace("FEC2611", "MS-FEC1610-0"))), pm);

        var adapter = new GarvevexSoapAdapter(NullLogger.Instance, new SoapClient(new HttpClient(new HttpClientHandler()), NullLogger.Instance));
        adapter.UseDefaultContext(await adapter.Login(GarvevexSoapAdapter.CreateHttpsWebServicePrefix("127.0.0.1", (ushort)server.Port), "operator", "Stand-in#1", CancellationToken.None));
        var bus = new Bus(adapter, NullLoggerFactory.Instance);
        bus.RegisterDownloadManagerTransfers();

        // RequiredOnly keeps firmware images to those the plan needs.
        var planner = new LoadPlanner(new LoadPlannerOptions { IncludeFirmwareImages = FilePreference.RequiredOnly },
            bus, new ControlDataCache(pm, NullLoggerFactory.Instance), new Licences { Answer = licence }, NullLoggerFactory.Instance);
        var plan = planner.AddDevice(Ahu);
        plan.AddCaf(caf);
        await planner.CalculatePlan(CancellationToken.None);
        return (planner, plan, bus);
    }

    [Fact]
    public async Task PlansTheCafArchiveForTheDeviceAndWritesItWithProgress()
    {
        var (planner, plan, bus) = await Plan(LicenseQueryStatus.Licensed);
        // The plan as a whole and the Moi file plan must both be free of excuses.
        Assert.Equal(PlanExcuseType.None, plan.Excuses);
        Assert.Equal(PlanExcuseType.None, plan.FilePlans[FileOid.Moi].Excuses);

        var progress = new Collect<FileProgressUpdate>();
        // Schedule options are set after planning and before submitting; a 10 ms poll keeps the
        // test short.
        planner.Schedule.PollInterval = 10;
        planner.Schedule.FileProgress = progress;
        var result = (await bus.Submit(planner.Schedule, CancellationToken.None)).Single();

        Assert.Equal(DownloadManagerJobResult.JobSummary.Complete, result.Summary);
        Assert.Contains(progress.Seen, p => p.DeviceCompletedSuccessfully);
    }

    [Fact]
    public async Task ADevicePackageTheLicenceSourceRefusesGivesTheLicenceExcuse()
    {
        var (planner, plan, _) = await Plan(LicenseQueryStatus.NotRecognized);
        // HasFlag is used because the licence miss may be combined with other excuse flags.
        Assert.True(plan.Excuses.HasFlag(PlanExcuseType.LicenseRequirementMiss));
        // A device whose package is refused gets no jobs at all.
        Assert.Empty(planner.Schedule.Jobs);
    }
}
