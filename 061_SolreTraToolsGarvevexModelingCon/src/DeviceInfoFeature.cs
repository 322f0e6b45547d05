using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using SolreTra.Tools.Packaging;
using SolreTra.Tools.Packaging.Bundles;
using Microsoft.Extensions.Logging;

namespace SolreTra.Tools.Garvevex.Modeling.Control
{
	/// <summary>
	/// Represents a device type information that can drive device operations.
	/// </summary>
	public class DeviceInfoFeature : DeviceFeature
	{
		/// <summary>
		/// Backing field for PushFiles.
		/// </summary>
		private readonly Dictionary<uint, DeviceInfoPushFile> _PushFiles = new Dictionary<uint, DeviceInfoPushFile>(6);

		/// <summary>
		/// Backing field for PullFiles.
		/// </summary>
		private readonly Dictionary<uint, DeviceInfoPullFile> _PullFiles = new Dictionary<uint, DeviceInfoPullFile>(6);

		/// <summary>
		/// Creates a new <see cref="DeviceInfoFeature" /> instance.
		/// </summary>
		/// <param name="feature">The feature that defines the relevant device type.</param>
		internal DeviceInfoFeature(Feature feature, ILogger log)
			: base(feature, log)
		{
			if (!(feature.Contents["info.xml"] is ReadableFileEntry infoEntry))
			{
				throw new InvalidDataException("Device info feature is missing info.xml");
			}

			using (var stream = infoEntry.OpenFile())
			{
				XDocument doc = XDocument.Load(stream);

				// Only the first TransferToDeviceType element anywhere in the document is used.
				var xferType = doc.Descendants("TransferToDeviceType").FirstOrDefault();

				if (xferType != null && Int32.TryParse(xferType.Value, out int value))
				{
					// Values other than 0 and 1 set neither download flag.
					switch (value)
					{
						case 0:
							UseLegacyFixedFilesDownload = true;
							break;

						case 1:
							UseBackgroundDownload = true;
							break;
					}
				}
				else if (DeviceType == DeviceType.Fec
					|| DeviceType == DeviceType.Iom
					|| DeviceType == DeviceType.SmartEquipment
					|| DeviceType == DeviceType.LocalDisplay
					|| DeviceType == DeviceType.ZigBeeFieldRouter)
				{
					// These types default to legacy download only when no numeric transfer type is
					// given.
					UseLegacyFixedFilesDownload = true;
				}

				var hardwareDisableCapability = doc.Descendants("HardwareDisableCapability").FirstOrDefault();
				if (hardwareDisableCapability != null)
				{
					HardwareOutputsInactiveWhenLogicDisabled = ParseBoolean(hardwareDisableCapability.Value);
				}

				var mstpManagerMulticastCapable = doc.Descendants("MstpManagerMulticastCapable").FirstOrDefault();
				if (mstpManagerMulticastCapable != null)
				{
					MstpManagerMulticastCapable = ParseBoolean(mstpManagerMulticastCapable.Value);
				}

				// Check the Push section.
				var pushSection = doc.Descendants("Push").FirstOrDefault();
				if (pushSection != null)
				{
					foreach (XElement child in pushSection.Elements("File"))
					{
						// A File element without an id, or with a non-numeric id, throws and fails
						// the constructor.
						uint fileID = UInt32.Parse(child.Attribute("id").Value);

						long? fileSizeLimit = null;
						var limitAttribute = child.Attribute("limit");
						// A limit that is missing or not an integer means no size limit.
						if (limitAttribute != null && Int64.TryParse(limitAttribute.Value, out long limit))
						{
							fileSizeLimit = limit;
						}
						var pushFile = new DeviceInfoPushFile(
							fileID,
							pushStrategy: FilePushStrategyExtensions.FromXmlName(child.Attribute("strategy")?.Value),
							pushCompression: FileCompressionExtensions.FromXmlName(child.Attribute("compression")?.Value),
							sizeLimit: fileSizeLimit
						);
						// Indexer assignment, so a repeated id keeps the last File element rather
						// than throwing.
						_PushFiles[pushFile.FileID] = pushFile;
					}
					// Any Push section counts as complete, even one with no File elements.
					IncompleteDownloadInformation = false;
				}
				else if (UseLegacyFixedFilesDownload || UseBackgroundDownload || (xferType != null && xferType.Value != "3"))
				{
					IncompleteDownloadInformation = true;
				}

				var cafSection = doc.Descendants("SupportsCafWorkflow").FirstOrDefault();
				if (cafSection != null)
				{
					SupportsCafWorkflow = ParseBoolean(cafSection.Value);
				}

				// Check the Pull section.
				var pullSection = doc.Descendants("Pull").FirstOrDefault();
				if (pullSection != null)
				{
					foreach (XElement child in pullSection.Elements("File"))
					{
						uint fileID = UInt32.Parse(child.Attribute("id").Value);
						var filterLevelAttr = child.Attribute("filterLevel");
						PullFilterLevel filterLevel = PullFilterLevel.Default;
						if (filterLevelAttr != null && filterLevelAttr.Value != null)
						{
							// Any integer is cast without range checking, so values outside the
							// named levels pass through.
							filterLevel = (PullFilterLevel)UInt32.Parse(filterLevelAttr.Value);
						}

						var pullFile = new DeviceInfoPullFile(
							fileID,
							pushCompression: FileCompressionExtensions.FromXmlName(child.Attribute("compression")?.Value),
							filterLevel
						);
						// A repeated pull id keeps the last entry.
						_PullFiles[pullFile.FileID] = pullFile;
					}
					IncompletePullInformation = false;
				}
				else
				{
					IncompletePullInformation = true;
				}

				var alternateSection = doc.Descendants("AlternateModels").FirstOrDefault();
				if (alternateSection != null)
				{
					// The list is materialised here, so the document is not held after the stream
					// closes.
					AlternateModelNames = alternateSection.Elements("ModelName").Select(x => x.Value).ToList();
				}
				else
				{
					AlternateModelNames = Enumerable.Empty<string>();
				}
			}
		}

		/// <summary>
		/// Gets a value indicating whether the device requires the "legacy fixed file download" to update its
		/// firmware.
		/// </summary>
		/// <value>
		/// A value indicating whether the device transfers firmware using the legacy mode.
		/// </value>
		public bool UseLegacyFixedFilesDownload { get; }

		/// <summary>
		/// Gets a value indicating whether the device can download files in the background.
		/// </summary>
		/// <value>
		/// A value indicating whether the device supports background downloads.
		/// </value>
		public bool UseBackgroundDownload { get; }

		/// <summary>
		/// Gets a value indicating whether the device has incomplete download information.
		/// </summary>
		/// <value>
		/// A value indicating incomplete download information.
		/// </value>
		public bool IncompleteDownloadInformation { get; }

		/// <summary>
		/// Gets a value indicating whether the device has incomplete pull information.
		/// </summary>
		/// <value>
		/// A value indicating incomplete pull information.
		/// </value>
		public bool IncompletePullInformation { get; }

		/// <summary>
		/// Gets a value indicating whether the device supports multicast messages destined to the MS/TP peer
		/// managed by this device.
		/// </summary>
		/// <value>
		/// A value indicating support for MS/TP peer mutlicast message support.
		/// </value>
		public bool MstpManagerMulticastCapable { get; }

		/// <summary>
		/// Gets a value indicating whether the device's hardware devices are deactivated when the device
		/// logical output states are disabled.
		/// </summary>
		/// <value>
		/// A value indicating support for logical output disabled.
		/// </value>
		public bool HardwareOutputsInactiveWhenLogicDisabled { get; }

		/// <summary>
		/// Gets a collection of device file identifiers to be pushed to the device via the "CAF device update"
		/// workflow. The key is the file identifier, and the value is the push strategy.
		/// </summary>
		/// <value>
		/// The list of file identifiers to be populated in the update.
		/// </value>
		public IReadOnlyDictionary<uint, DeviceInfoPushFile> PushFiles
		{
			get { return _PushFiles; }
		}

		/// <summary>
		/// Gets a collection of device file identifiers that can be accepted via pull requests.
		/// The key is the file identifier, and the value is the push and filter levels.
		/// </summary>
		/// <value>
		/// The list of file identifiers that are available.
		/// </value>
		public IReadOnlyDictionary<uint, DeviceInfoPullFile> PullFiles
		{
			get { return _PullFiles; }
		}

		/// <summary>
		/// Gets a value indicating whether the device is capable of participating in the CAF firmware workflow.
		/// </summary>
		public bool SupportsCafWorkflow { get; }

		/// <summary>
		/// Gets additional device types that support this firmware.
		/// </summary>
		/// <value>
		/// A collection of device model identifiers supported by this firmware.
		/// </value>
		public IEnumerable<string> AlternateModelNames { get; private set; }

		/// <summary>
		/// Gets a value indicating whether this firmware is capable of being pushed to the device via CAF.
		/// </summary>
		/// <value>
		/// A value indicating that this firmware can be pushed via CAF.
		/// </value>
		[Obsolete]
		public bool SupportsCafPush => PushFiles.Any(x => x.Value.PushStrategy == FilePushStrategy.CafToArchive);

		/// <summary>
		/// Parses an feature info element into a boolean value.
		/// </summary>
		/// <param name="str">The info element text.</param>
		/// <returns>The boolean value.</returns>
		internal static bool ParseBoolean(string str)
		{
			if (Boolean.TryParse(str, out bool value))
			{
				return value;
			}
			// Accepts true/false in any case, or an integer where nonzero is true; anything else,
			// including null, is false.
			return Int32.TryParse(str, out int iValue) && iValue != 0;
		}
	}
}
