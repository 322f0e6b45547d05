using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using Objects = SolreTra.Tools.Garvevex.Objects;
using SolreTra.Tools.Garvevex;
using SolreTra.Tools.Garvevex.Modeling.Control;
using SolreTra.Tools.Garvevex.Applications.Controllers;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.DeviceMessaging;
using SolreTra.Tools.Garvevex.DeviceMessaging.Requests;
using SolreTra.Tools.Garvevex.DeviceLoading.DownloadManagerTransfers.Requests;
using SolreTra.Tools.Garvevex.DeviceLoading.SABusProvisioning;
using SolreTra.Tools.Garvevex.DataTypes;
using SolreTra.Tools.Garvevex.LoadingConversions;
using SolreTra.Tools.Switchboard;
using Microsoft.Extensions.Logging;
using SolreTra.Tools.Packaging.Licensing;
using Bus = SolreTra.Tools.Switchboard.Bus;

namespace SolreTra.Tools.Garvevex.DeviceLoading
{
	/// <summary>
	/// A plan for loading data and apps to a device
	/// </summary>
	public class DevicePlan : DevicePlanBase
	{
		/// <summary>
		/// The parent Bus instance
		/// </summary>
		private readonly Bus Bus;

		internal DevicePlan(Bus bus, RemoteFieldDevice device, LoadPlannerOptions options, IControlDataCache dataCache, ILicenseSource licenseSource, SABusProvisioningCache sabpCache, ILoggerFactory logFactory)
			: base(device, options, dataCache, licenseSource, sabpCache, logFactory)
		{
			Bus = bus;
		}

		protected override async Task UpdateDeviceInformation(CancellationToken cancellationToken)
		{
			try
			{
				// Frozen is set before the read, so it stays set whether the read succeeds or
				// fails.
				Frozen = true;

				_DeviceInformation = await Bus.Submit(
					new GetControllerInformation(Device),
					cancellationToken
				);
			}
			catch (CommandFailedException e)
			{
				Log.LogInformation("Device was not available (code {code})", e.ErrorCode);
				// A placeholder built from Device replaces the failed read, so the ModelName check
				// below never dereferences null.
				_DeviceInformation = new ControllerInformation(Device, (string)null);
				Fail(PlanExcuseType.DeviceReadError);
			}
			catch (ReadFailedException e)
			{
				Log.LogInformation("Device was not available (code {code})", e.ErrorCode);
				_DeviceInformation = new ControllerInformation(Device, (string)null);
				Fail(PlanExcuseType.DeviceReadError);
			}
			catch (UnexpectedDataException e)
			{
				Log.LogInformation(e, "Device returned unusable data");
				_DeviceInformation = new ControllerInformation(Device, (string)null);
				Fail(PlanExcuseType.DeviceReadError);
			}

			// This shouldn't happen; BACnet manufacturer and name are mandatory properties.  But it does happen.
			if (_DeviceInformation.ModelName == null || (!_DeviceInformation.AcsVersion.HasValue && _DeviceInformation.SystemStatus != JalberioSystemStatus.DownloadInProgress))
			{
				Log.LogWarning("Got unusable controller information");
				Fail(PlanExcuseType.DeviceReadError);
			}
		}

		internal override async Task<FileObjectContainer> ExecuteCafSABusProvisioningStrategy(DeviceInfoPushFile pushData, CancellationToken cancellationToken)
		{
			var protoFile = new FileObjectContainer((FileOid)pushData.FileID);

			// With no packager there is nothing to provision, so the file is returned marked
			// NotApplicable and has no Loader.
			if (SABusProvisioningPackager == null)
			{
				protoFile.Excuses |= PlanExcuseType.NotApplicable;
				return protoFile;
			}

			try
			{
#if SABUS_ONLINE_PROVISIONING
				await SABusProvisioningPackager.AddFromOnline(Bus, Device, cancellationToken);
#endif

				switch (Options.IncludeFirmwareImages)
				{
					case FilePreference.Never:
					// The file still receives a Loader below, but the NotNecessary excuse keeps
					// TrySchedule from scheduling it.
					case FilePreference.RequiredOnly:
						protoFile.Excuses = protoFile.Excuses | PlanExcuseType.NotNecessary;
						break;
					case FilePreference.UpgradeOnly:
						// Under UpgradeOnly, the file is only loaded when the packager reports
						// that the controller lacks the provisioning resources.
#if SABUS_ONLINE_PROVISIONING // see 053 ProvisioningPackager: the online provisioning check is out of the build
						if (!await SABusProvisioningPackager.CalculateNecessity(Bus, Device, cancellationToken))
						{
							Log.LogInformation("Controller already fulfills the provisioning resources");
							protoFile.Excuses = protoFile.Excuses | PlanExcuseType.NotNecessary;
						}
#endif
						break;
					case FilePreference.Always:
						break;
				}
			}
			catch (Exception e) when (e is UnsupportedByDeviceException || e is ReadFailedException || e is UnexpectedDataException)
			{
				// Can only resort to old SABP loader
				Log.LogInformation("Device does not actually support SABP", e);
				// The read error excuses only this file, not the whole device plan.
				protoFile.Excuses = protoFile.Excuses | PlanExcuseType.DeviceReadError;
			}

			// The loader is attached even when the file carries excuses; TrySchedule decides from
			// the excuses whether it is used.
			protoFile.Loader = SabpCache.GetLoader(SABusProvisioningPackager, DeviceInformation.ModelName);

			return protoFile;
		}

		internal IEnumerable<DownloadManagerWriteJob> ScheduleJobs(ILogger log, int priority)
		{
			// Any device-level excuse, including Excluded or DeviceReadError, means no jobs at all
			// are produced for this device.
			if (Excuses != PlanExcuseType.None)
			{
				log.LogInformation("Skipped device due to {Excuses}", Excuses);
				yield break;
			}

			// ModelName and CurrentStateData are both read below, to build the jobs and to pick
			// between background and legacy loading.
			if (_DeviceInformation == null || _DeviceInformation.ModelName == null || CurrentStateData == null)
			{
				log.LogWarning("Cannot create a job due to missing information");
				yield break;
			}

			// Rejects files already processed, files with any excuse, and files without a Loader.
			// It marks accepted files scheduled, so the same file is not queued twice.
			bool TrySchedule(DevicePlanFile plan)
			{
				if (plan.Processed)
					return false;

				if (plan.Excuses != PlanExcuseType.None)
				{
					// NotRequested and NotApplicable are expected outcomes, so they are skipped
					// without a log entry. Other excuses are logged.
					if (!plan.Excuses.HasFlag(PlanExcuseType.NotRequested) && !plan.Excuses.HasFlag(PlanExcuseType.NotApplicable))
						log.LogInformation("Skipped {fileID} due to {Excuses}", plan.FileID, plan.Excuses);
					return false;
				}

				if (plan.Loader == null)
				{
					log.LogWarning("Skipped {fileID}: it had no Loader but also no Excuses", plan.FileID);
					return false;
				}

				plan.MarkScheduled();
				return true;
			}

			// Highest Priority first; equal priorities fall back to FileID order, so the job file
			// order and the legacy job sequence stay stable from one run to the next.
			var orderedPlans = _FilePlans.Values.OrderByDescending(plan => plan.Priority).ThenBy(plan => plan.FileID);

			if (CurrentStateData.UseBackgroundDownload)
			{
				var writeJob = new DownloadManagerBackgroundWriteJob(
					_DeviceInformation.ModelName,
					Device,
					Enumerable.Empty<(FileOid fileOid, Func<Stream> source)>().ToArray()
				) { Priority = priority };

				foreach (var plan in orderedPlans)
				{
					if (TrySchedule(plan))
						writeJob.AddFile(plan.FileID, plan.Loader, plan.DataLength);
				}

				// When every file is filtered out, no background job is returned, so an empty job
				// never reaches the device.
				if (writeJob.Files.Count == 0)
				{
					log.LogInformation("Skipped device due to all files being skipped");
					yield break;
				}

				log.LogInformation("BGDL Job with {fileCount} files: {fileList}", writeJob.Files.Count, string.Join(",", writeJob.Files.Select(f => f.Key)));

				yield return writeJob;
			}
			else
			{
				foreach (var plan in orderedPlans)
				{
					if (!TrySchedule(plan))
						continue;

					var writeJob = new DownloadManagerLegacyWriteJob(
						_DeviceInformation.ModelName,
						plan.FileID,
						plan.Loader,
						plan.DataLength,
						Device
					)
					{ Priority = priority };

					log.LogInformation("Legacy {loadType} Job", writeJob.LoadType);

					yield return writeJob;
				}
			}
		}

		/// <summary>
		/// Whether this plan has been scheduled to be loaded to the device
		/// </summary>
		public bool Scheduled
		{
			get
			{
				return _Scheduled;
			}
			protected set
			{
				_Scheduled = value;
			}
		}

		/// <summary>
		/// Exclude this device from the current load.
		/// </summary>
		public void Exclude()
		{
			Log.LogInformation("Device Plan for {device} was excluded by the API consumer.", Device.ToString());
			// Excluded sets a device-level excuse, so ScheduleJobs produces no jobs for this
			// device.
			Fail(PlanExcuseType.Excluded);
		}
	}
}
