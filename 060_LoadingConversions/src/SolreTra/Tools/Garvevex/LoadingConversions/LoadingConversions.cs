using System;
using System.IO;
using System.Xml;
using System.Linq;
using System.Collections.Generic;
using System.Xml.Linq;
using SolreTra.GarvevexIII.Constants;
using SolreTra.GarvevexIII.MoiConversions;
using SolreTra.Tools.Garvevex.Applications;
using SolreTra.Tools.Garvevex.Applications.Controllers;
using SolreTra.Tools.Garvevex.Classes;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.DeviceMessaging;
using SolreTra.Tools.Garvevex.LoadingConversions.Exceptions;
using SolreTra.Tools.Garvevex.Objects.Elements;
using SolreTra.Tools.Garvevex.Objects.PropertyHandlers;
using SolreTra.Tools.Garvevex.Classes.Elements;
using SolreTra.Tools.Useful.Collections;
using SolreTra.Tools.Useful.DataStructures;
using SolreTra.Tools.Useful.Xml;
using Microsoft.Extensions.Logging;
using PackageManager = SolreTra.Tools.Packaging.PackageManager;
using UnsignedByte = SolreTra.Tools.Garvevex.Objects.Elements.UnsignedByte;
using Property = SolreTra.Tools.Garvevex.Classes.Elements.Property;

namespace SolreTra.Tools.Garvevex.LoadingConversions
{
	public static class LoadingConversions
	{
		private static readonly XNamespace CoreNamespace = "http://solretra.com/GarvevexIII/2002/3/Core";

		/// <summary>
		/// Converts a CAF into it's binary format. Validates the CAF first because a binary CAF conversion cannot handle invalid objects.
		/// </summary>
		/// <param name="caf">The CAF.</param>
		/// <param name="moiStream">The MOI we want to write out to.</param>
		/// <exception cref="CafValidationFailedException">Thrown if the CAF is invalid.</exception>
		public static void CafToMoi(Applications.Controllers.Caf caf, Stream moiStream)
		{
			CafToMoi(caf, moiStream, true);
		}

		/// <summary>
		/// Converts a CAF into it's binary format. Prevalidates the CAF first because binary CAF conversions cannot handle invalid objects.
		/// </summary>
		/// <param name="caf">The CAF.</param>
		/// <param name="moiStream">The MOI we want to write out to.</param>
		/// <param name="validate">Whether to validate before converting.</param>
		/// <exception cref="CafValidationFailedException">Thrown if the CAF is invalid. <see cref="CafValidationFailedException"/></exception>
		public static void CafToMoi(Applications.Controllers.Caf caf, Stream moiStream, bool validate = true)
		{
			MemoryStream mstream = new MemoryStream();
			// Save writes the XML and returns the failures found; with validate false the list can
			// still be non-empty, and any failure stops the conversion before anything reaches
			// moiStream.
			List<Validations.Failure> failures = caf.Save(mstream, OutputFormat.Xml, validate);

			if (failures.Any())
			{
				throw new CafValidationFailedException(failures);
			}

			// Save leaves the position at the end of the XML, so rewind or XmlToMoi reads nothing.
			mstream.Position = 0;
			Status moiStatus = MoiConversion.XmlToMoi(mstream, moiStream, MoiConversionType.Create,
				out string problemObject, out ushort problemAttribute);

			if (moiStatus != Status.Success)
			{
				throw new InvalidDataException(
					$"Problem converting CAF to MOI. Problem object: {problemObject}, problem attribute: {problemAttribute}");
			}
		}

		/// <summary>
		/// Converts a remote field device archive into a CAF
		/// </summary>
		/// <returns>The CAF.</returns>
		/// <param name="moiStream">Moi stream, the raw archive data.</param>
		/// <param name="staticPssStream">The static PSS stream.</param>
		/// <param name="dynamicPssStream">The dynamic PSS stream.</param>
		/// <param name="classData">Class data for the device (not from part of firmware from the controller, online nonpersitent).</param>
		/// <param name="pm">PackageManager pm, for opening the CAF.</param>
		/// <param name="logFactory">A logger factory from which to squirt logs.</param>
		public static Applications.Controllers.Caf ArchiveToCaf(RemoteFieldDevice fromDevice, Stream moiStream,
			Stream staticPssStream, Stream dynamicPssStream,
			Classes.Classes classData, PackageManager pm, ILoggerFactory logFactory)
		{
			var logger = logFactory.CreateLogger(nameof(LoadingConversions));

			// reset stream positions... they will not be advanced during the read.
			moiStream.Position = 0;
			staticPssStream.Position = 0;
			dynamicPssStream.Position = 0;

			// Merge in the class data.
			DomNode cachedClasses = classData.ObjectClasses.ToNode();

			MemoryStream cacheStream = new MemoryStream();
			DomNamespace defaultNamespace = DomNamespace.Get("http://www.w3.org/2001/XMLSchema-instance");
			OneToOneDictionary<DomNamespace, string> namespacePrefixes =
				new OneToOneDictionary<DomNamespace, string> {{defaultNamespace, "xsi"}};
			XmlProcessor.Write(cachedClasses, cacheStream, namespacePrefixes, false);
			XDocument deviceConfig = MoiToXDocument(moiStream, cacheStream, logger);

			// We now have the raw archive as an XDocument (from an XML string).

			#region Convert flattened PSS to XML

			string wd = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());
			DirectoryInfo tempWorkDir = Directory.CreateDirectory(wd);
			string staticPss = Path.Combine(wd, "Static.pss");
			string dynamicPss = Path.Combine(wd, "Dynamic.pss");

			using (Stream fstatic = File.Create(staticPss))
			{
				staticPssStream.CopyTo(fstatic);
			}

			using (Stream fdynamic = File.Create(dynamicPss))
			{
				dynamicPssStream.CopyTo(fdynamic);
			}

			// Version check on the value of property 4128 on any object: 53 or above selects ESVC
			// format 2, anything lower selects 1. Root.Elements throws if the document has no
			// root.
			ushort esvc = (ushort) ((int) deviceConfig.Root.Elements($"{CoreNamespace + "object"}")
				.Elements($"{CoreNamespace + "property"}")
				.Where(item => item.Attribute("id").Value == "4128")
				.FirstOrDefault () >= 53
				? 2
				: 1);

			// PssToXml reads the class cache from the start; MoiToXDocument already moved it to
			// the end.
			cacheStream.Position = 0;
			// The conversion reads Static.pss and Dynamic.pss from wd and writes simple.xml and
			// complex.xml into the same folder, which are loaded next.
			Status s = MoiConversion.PssToXml(wd, cacheStream, esvc);

			if (s != Status.Success) throw new ArchiveToXmlConversionFailedException("The PSS to XML conversion failed.");

			string xmlOutSimple = Path.Combine(wd, "simple.xml");
			string xmlOutComplex = Path.Combine(wd, "complex.xml");

			XDocument xmlSimple;

			using (System.IO.Stream fsimple = new FileStream(xmlOutSimple, FileMode.Open, FileAccess.Read))
			{
				xmlSimple = XDocument.Load(fsimple);
			}

			XDocument xmlComplex;

			using (System.IO.Stream fcomplex = new FileStream(xmlOutComplex, FileMode.Open, FileAccess.Read))
			{
				xmlComplex = XDocument.Load(fcomplex);
			}

			#endregion

			// Simple data is merged before complex data, so when both hold the same property the
			// complex value wins.
			MergeObjects(deviceConfig.Root, xmlSimple.Root, classData, logger);
			logger.LogDebug("Merged simple data.");

			MergeObjects(deviceConfig.Root, xmlComplex.Root, classData, logger);
			logger.LogDebug("Merged complex data.");

			// End PSS to XML Conversion

			// Remove all the temporary files created in computing the PSS/XML merge.
			tempWorkDir.Delete(true);

			MemoryStream caf = new MemoryStream();

			deviceConfig.Save(caf);
			// Rewind so the Caf constructor reads the document from the start.
			caf.Position = 0;

			Applications.Controllers.Caf retCaf = new Applications.Controllers.Caf(caf, pm);
			// try to get the MAC address from the device we're downloading from...
			SetMacIfAppropriate(retCaf, fromDevice, logger);
			return retCaf;
		}

		/// <summary>
		/// Converts a remote field device archive into a CAF
		/// </summary>
		/// <returns>The CAF.</returns>
		/// <param name="moiStream">Moi stream, the raw archive data.</param>
		/// <param name="classData">Class data for the device (not from part of firmware from the controller, online nonpersitent).</param>
		/// <param name="pm">PackageManager pm, for opening the CAF.</param>
		/// <param name="logFactory">A logger factory from which to squirt logs.</param>
		public static Applications.Controllers.Caf MoiToCaf(RemoteFieldDevice fromDevice, Stream moiStream,
			Classes.Classes classData, PackageManager pm, ILoggerFactory logFactory)
		{
			var logger = logFactory.CreateLogger(nameof(LoadingConversions));

			// reset stream position... it will not be advanced during the read.
			moiStream.Position = 0;

			// Merge in the class data.
			DomNode cachedClasses = classData.ObjectClasses.ToNode();

			MemoryStream cacheStream = new MemoryStream();
			DomNamespace defaultNamespace = DomNamespace.Get("http://www.w3.org/2001/XMLSchema-instance");
			OneToOneDictionary<DomNamespace, string> namespacePrefixes =
				new OneToOneDictionary<DomNamespace, string> {{defaultNamespace, "xsi"}};
			XmlProcessor.Write(cachedClasses, cacheStream, namespacePrefixes, false);
			XDocument deviceConfig = MoiToXDocument(moiStream, cacheStream, logger);

			MemoryStream caf = new MemoryStream();
			deviceConfig.Save(caf);
			caf.Position = 0;

			Applications.Controllers.Caf retCaf = new Applications.Controllers.Caf(caf, pm);
			// try to get the MAC address from the device we're downloading from...
			SetMacIfAppropriate(retCaf, fromDevice, logger);
			return retCaf;
		}

		private static XDocument MoiToXDocument(Stream moiStream, Stream classCacheStream, ILogger log)
		{
			MemoryStream msConfigXml = new MemoryStream();
			// The cache stream was just written and sits at its end, so it must be rewound before
			// the recovery read.
			classCacheStream.Position = 0;

			// don't forget to seek!
			Status s = MoiConversion.MoiToXmlRecovery(moiStream, msConfigXml, classCacheStream,
				out var warnings, out string problemObject, out ushort problemAttribute, new XmlDocument());

			// Recovery warnings are logged even when the conversion then fails, so the log shows
			// what was recovered before the throw.
			if (warnings.Any())
			{
				log.LogWarning("The archive was recovered from an inconsistent state.");
				foreach (AttributeWarning w in warnings)
				{
					log.LogWarning($"Recovery: {{Type}}, {{ObjectClass}}, {{ObjectInstance}}, {{Attribute}}", w.Type, w.ObjectClass, w.ObjectInstance, w.Attribute);
				}
			}

			if (s != Status.Success)
			{
				log.LogError("MOI to XML conversion failed.");
				throw new ArchiveToXmlConversionFailedException("The MOI to XML conversion failed.");
			}

			msConfigXml.Position = 0;
			XDocument deviceConfig = XDocument.Load(msConfigXml);

			// Unpacking happens here, so both ArchiveToCaf and MoiToCaf see the ESVCs under the
			// Control Sequence and never the class 127 object.
			UnpackArchiveXmlStorageObject(deviceConfig.Root, log);
			log.LogInformation("Unpacked \"Storage Object\" 127.");

			return deviceConfig;
		}

		private static void SetMacIfAppropriate(Applications.Controllers.Caf caf, RemoteFieldDevice fromDevice, ILogger log)
		{
			// Copy this from the device we're downloading, not from the archive:
			// If the device is an MSTP FECU on a Field Controller bus, the MAC might not match the archive we're restoring.
			if (fromDevice is MstpDevice mstp)
			{
				// Only the first Field Controller MS/TP bus is updated; with no such bus the MAC
				// is left as archived.
				var bus = caf.Device.Buses.Where(x => x.Type == MstpDataLinkBusTypeSet.FieldControllerMstpDataLink)
					.FirstOrDefault();

				if (bus != null)
				{
					var mac = bus.Object.Properties[AttributeSet.PropLocalMacAddress];
					if (mac != null)
					{
						((GenericPropertyHandler<byte, UnsignedByte, NumericProperty>) mac.AsUnsignedByte()).Value =
							(byte) mstp.MacAddress;
					}

					// This is logged even when the bus has no local MAC property and nothing was
					// written.
					log.LogInformation("MSTP FC bus upload: MAC Address set to {1}.", (byte) mstp.MacAddress);
				}
			}
		}

		private static void MergeObjects(
			XElement mergeTo,
			XElement mergeFrom,
			Classes.Classes classData,
			ILogger log)
		{
			foreach ((XElement property, XElement parent) in mergeFrom.Elements($"{CoreNamespace+"object"}")
				.Elements($"{CoreNamespace + "property"}")
				.Select(p => (p, p.Parent)))
			{
				// Prepare an instance to merge...
				var propertyToWrite = property;
				// id, bacnetClassid and objectid are required on every merged property and its
				// object; a missing attribute throws, and the parse fails on values outside
				// ushort.
				ushort propertyId = ushort.Parse(propertyToWrite.Attribute("id").Value);
				ushort bacnetClassId = ushort.Parse(parent.Attribute("bacnetClassid").Value);
				string objectId = parent.Attribute("objectid").Value;
				log.LogDebug("Merge candidate (BACnetClass:oid | property) : {1}:{2} | {3}", bacnetClassId, uint.Parse(objectId), propertyId);

				// Don't overwrite objectID with the oid from the archive...
				if (propertyId == 32527)
				{
					log.LogWarning("Item Reference is never merged. Skipping...");
					continue;
				}

				// Look for a corresponding object to merge back into...
				XElement mergeToObject;
				// Class 8 is matched on class alone because a device has a single device object
				// whose OID may differ from the stored one.
				if (bacnetClassId == 8)
				{
					// if we're merging back a device object, it's the only one, and the OID may not match (for example, with a PCG it has an "IO Module" OID
					log.LogDebug("Merging to device object - find the only device object in target XML");
					// Target objects are compared by BACnet class, found by translating each one's
					// classid through the class data, so classes sharing a BACnet class match each
					// other.
					mergeToObject = mergeTo.Elements($"{CoreNamespace + "object"}")
						.Where(obj => ClassIdToBACnetClassId(ushort.Parse(obj.Attribute("classid").Value), classData, log) == bacnetClassId)
						.FirstOrDefault();
				}
				else
				{
					// find objects with corresponding bacnetClass and oid to merge
					log.LogDebug("Find {1}:{2} in target XML", bacnetClassId, uint.Parse(objectId));
					mergeToObject = mergeTo.Elements($"{CoreNamespace + "object"}")
						.Where(obj => obj.Attribute("objectid").Value == objectId
						&& ClassIdToBACnetClassId(ushort.Parse(obj.Attribute("classid").Value), classData, log) == bacnetClassId)
						.FirstOrDefault();
				}

				// Properties whose object is not in the archive are dropped, never created.
				if (mergeToObject == null)
				{
					log.LogWarning("No matching object in target XML. Skipping...");
					continue;
				}

				// make sure we're allowed to merge this property
				ushort classId = ushort.Parse(mergeToObject.Attribute("classid").Value);

				if (classData.Contains ((ClassSet)(int)classId))

				{
					Property ppty = classData.GetClass ((ClassSet)(int)classId)
						.GetProperties ().FirstOrDefault (p => (ushort)p.Id.Value == propertyId);

					if (ppty == null)
					{
						log.LogWarning("Property {1} not found on Class {1} in class data. Skipping...", propertyId, bacnetClassId);
						continue;
					}

					// Only properties marked archivable or configurable in the class data are
					// merged back; null flags count as false.
					if (!(ppty.Archive == true || ppty.Configurable == true))
					{
						log.LogWarning("{1}:{2} not configurable or archivable. Skipping...", bacnetClassId, propertyId);
						continue;
					}

					WriteOrOverwriteProperty (mergeToObject, propertyId, propertyToWrite, log);

					// Property 75 carries the object's identifier, so the objectid attribute is
					// updated to match its BACoid value; First throws if the data has no BACoid.
					if (propertyId == 75)
					{
						string name = propertyToWrite.Elements($"{CoreNamespace + "data"}")
							.Elements($"{CoreNamespace + "BACoid"}")
							.Select(copyThis => copyThis).First().Value;
						mergeToObject.Attribute ("objectid").Value = name;
					}
				}
				else
				{
					log.LogWarning("Class {1} not found in class data. Skipping...", bacnetClassId);
					continue;
				}
			}
		}

		/// <summary>
		/// Falls back to the raw classid when the class is unknown, and to the class's own Id when
		/// it has no BACnet class id.
		/// </summary>
		private static ushort ClassIdToBACnetClassId(ushort classId, Classes.Classes classData, ILogger log)
		{
			if (!classData.Contains((ClassSet)(int)classId))
			{
				log.LogWarning("Checked BACnet Class ID for a class not in class data: {1}", classId);
				return classId;
			}

			ObjectClass objectClass = classData.GetClass((ClassSet)(int)classId);
			if (objectClass.BacNetClassId.HasValue)
				return (ushort)objectClass.BacNetClassId.Value;
			else
				return (ushort)objectClass.Id.Value;
		}

		/// <summary>
		/// Removes the ESVCs from the 'Catch-all' object - placing them within the Control Sequence.
		/// </summary>
		/// <param name="archiveXml">Archive xml.</param>
		/// <param name="log">Log.</param>
		private static void UnpackArchiveXmlStorageObject(XElement archiveXml, ILogger log)
		{
			// find storage object
			XElement storageObject = (from item in archiveXml.Elements($"{CoreNamespace + "object"}")
				where item.Attribute("classid").Value == "127" select item).FirstOrDefault();

			// get ESVCs
			string[] ArchivePackedProperties = { "3894", "3926", "3927", "6001", "3383", "3384" };
			// This query is lazy; it runs inside the loop below, and the storage object must exist
			// or this throws.
			var ESVCs = from item in storageObject.Elements($"{CoreNamespace + "property"}")
				where ArchivePackedProperties.Contains(item.Attribute("id").Value)
				select item;

			XElement controlSequence = (from item in archiveXml.Elements($"{CoreNamespace + "object"}")
				where item.Attribute("classid").Value == "575" select item).FirstOrDefault();

			// Find control sequence, add
			if (controlSequence != null)
			{
				foreach (var bac in ESVCs)
				{
					ushort propertyId = ushort.Parse(bac.Attribute("id").Value);
					log.LogDebug("Merging property {1} back into the Control Seqeunce...", propertyId);
					WriteOrOverwriteProperty(controlSequence, propertyId, bac, log);
				}
			}
			else
			{
				log.LogError("No control sequence found in the archive. This is a major problem.");
			}

			// Remove Catch-all storage object.
			storageObject.Remove();
		}

		/// <summary>
		/// Properties are matched by their id attribute as a decimal string, so ids with leading
		/// zeros will not match.
		/// </summary>
		private static void WriteOrOverwriteProperty(XElement toObject, uint propertyId, XElement propertyToWrite, ILogger log)
		{
			log.LogDebug("Looking for property {1} in target XML...", propertyId);

			XElement mergeToProperty = toObject.Elements($"{CoreNamespace + "property"}")
					.Where(p => p.Attribute("id").Value == propertyId.ToString()).FirstOrDefault();

			if (mergeToProperty != null)
			{
				log.LogDebug("Property {1} found, overwriting...", propertyId);

				// Overwrite
				XElement copyThis = propertyToWrite.Elements($"{CoreNamespace + "data"}")
					.Select(cT => cT).First();
				// The existing property is assumed to hold its data as its first child; that node
				// is replaced by a copy of the first data element of the source.
				mergeToProperty.FirstNode.Remove();
				mergeToProperty.Add(new XElement(copyThis));
			}
			else
			{
				log.LogDebug("Property {1} not found, adding new property...", propertyId);

				// Write
				toObject.Add(new XElement(propertyToWrite));
			}
		}
	}
}
