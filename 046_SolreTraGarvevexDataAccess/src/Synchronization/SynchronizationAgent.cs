using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Xml;
using System.Xml.XPath;
using SolreTra.Garvevex.DataAccess.DataAccessSupport;
using SolreTra.Garvevex.DataAccess.DataSourceAddressResolution;
using SolreTra.Garvevex.DataAccess.DataTypes;
using SolreTra.Garvevex.DataAccess.DeviceData;
using SolreTra.Garvevex.DataAccess.LocalRequests.Compatibility;
using SolreTra.Garvevex.DataAccess.RequestManagement;
using SolreTra.Garvevex.DataAccess.Resource;
using SolreTra.Garvevex.DataAccess.Synchronization.CommandManagement;
using SolreTra.Garvevex.DataAccess.Synchronization.Operation;
using SolreTra.Garvevex.DataAccess.Synchronization.Validation;
using SolreTra.Garvevex.DataAccess.Util;
using SolreTra.GarvevexIII.Constants;
using Command = SolreTra.Garvevex.DataAccess.DataTypes.Command;

namespace SolreTra.Garvevex.DataAccess.Synchronization
{
    /// <summary>
    /// Dispatches synchronization function ids. Command functions share one CommandServer; the
    /// other functions run as independent queries.
    /// </summary>
    internal class SynchronizationAgent : IRequest
    {
        /// <summary>
        /// Static, so command state survives across requests and agent instances. It stays null
        /// until the first command request.
        /// </summary>
        static CommandServer commandServer;

        /// <summary>
        /// Main entry point for command agent.
        /// </summary>
        public object Execute(RequestArgs args)
        {
            // Most cases cast their parameters directly, so a parameter of the wrong type throws
            // out of Execute. An unknown function id returns an UnsupportedRequest status instead
            // of throwing.
            switch (args.FunctionId)
            {
                case FunctionId.SubmitNewCommand:
                    return SubmitNewCommand((GarvevexListOf)args.Parameters[0]);
                case FunctionId.GetCommandStatus:
                    // Checked here so the failure keeps the QueryResult shape that
                    // GetCommandStatus returns, with empty XML.
                    if (!(args.Parameters[0] is Command))
                    {
                        return new QueryResult(new StatusResult(Status.WS_InvalidParameter, "Parameter for GetCommandStatus must be Command Object"),
                                               new UnprocessedXml());
                    }
                    return GetCommandStatus((Command)args.Parameters[0]);
                case FunctionId.ChangeCommandState:
                    return ChangeCommandState((Command)args.Parameters[0]);
                case FunctionId.GetDevicePackageFileInformation:
                    return GetDevicePackageFileVersions(args);
                case FunctionId.GetRadioPackageFileInformation:
                    return GetRadioPackageFileVersions(args);
                case FunctionId.UpdateDeviceCache:  // from DatabaseUpdate utility
                    return UpdateDeviceCache(args);
                case FunctionId.PopulateMapDownloadData:
                    return PopulateMapDownloadData(args.Parameters);
                case FunctionId.GetControllerPackageData:
                    return GetControllerPackageData(args.Parameters);
                case FunctionId.GetProvisioningPackageNecessity:
                    return GetProvisioningPackageNecessity(args);
                case FunctionId.GetSabProvisioning:
                    return GetSabProvisioningData(args.Parameters);
                default:
                    return new StatusResult
                    {
                        FailedObject = args.Reference,
                        Code = Status.UnsupportedRequest,
                        Note = string.Format("The {0} function (number {1}) is unknown to ObjectRequest.",
                                             args.FunctionId, (ushort)args.FunctionId)
                    };
            }
        }

        /// <summary>
        /// We can have an accidental instance so we are being careful
        /// </summary>
        private static void Start()
        {
            // Created on first use and reused afterwards. Every command entry point calls Start
            // before touching commandServer.
            if (commandServer == null)
            {
                commandServer = new CommandServer();
            }
        }

        /// <summary>
        /// Execute a command and send back a status result.  All current work 
        /// is done in a state machine that uses a background worker.
        /// </summary>
        private static StatusResult SubmitNewCommand(GarvevexListOf listOfCommands)
        {
            Start();
            return commandServer.AddNewCommand(listOfCommands);
        }

        /// <summary>
        /// Get the status of a command
        /// </summary>
        private static QueryResult GetCommandStatus(Command command)
        {
            Start();
            return commandServer.GetCommandStatus(command);
        }

        /// <summary>
        /// Change the command state to Run or Pause.
        /// </summary>
        private static StatusResult ChangeCommandState(Command command)
        {
            Start();
            return commandServer.ChangeCommandState(command);
        }

        /// <summary>
        /// Query packages for deviceUDT files.
        /// </summary>
        /// <param name="command">A string productCode, optional byte DmcsVersion, and optional byte AcsVersion</param>
        /// <returns>A list of files as tuples with a byte array and version.</returns>
        private object GetDevicePackageFileVersions(RequestArgs command)
        {
            // A wrong parameter type surfaces as InvalidCastException and maps to
            // WS_InvalidParameter. Any other failure maps to WS_UnknownError.
            try
            {
                string productCode = (string)command.Parameters[0];

                byte? dmcsVersion = null;
                byte? acsVersion = null;
                // Four-part default used when parameter 3 is absent or does not parse.
                var firmwareVersion = new ExtendedVersion(new int[4]);
                int paramLength = command.Parameters.Length;

                // Optional versions stay null when absent or unparsable. They must fit in a byte,
                // so "256" leaves the version null.
                if (paramLength > 1)
                {
                    if (byte.TryParse((string)command.Parameters[1], out byte value))
                        dmcsVersion = value;
                }

                if (paramLength > 2)
                {
                    if (byte.TryParse((string)command.Parameters[2], out byte value))
                        acsVersion = value;
                }

                if (paramLength > 3)
                {
                    if (ExtendedVersion.TryParse((string)command.Parameters[3], out var hardwareVersion))
                        firmwareVersion = hardwareVersion;
                }

                return Operation.PackageResourceInformationQuery.CreateDevicePackageResourceQuery(productCode, dmcsVersion, acsVersion, firmwareVersion).Execute();
            }
            catch (InvalidCastException ex)
            {
                return new StatusResult(Status.WS_InvalidParameter, ex.Message);
            }
            catch (Exception ex)
            {
                return new StatusResult(Status.WS_UnknownError, ex.Message);
            }
        }

        /// <summary>
        /// Write the device deviceUDT's backing files out to their designated places, using the dirPath on the DataSourceAddress.
        /// </summary>
        /// <param name="args"></param>
        private object PopulateMapDownloadData(object[] args)
        {
            // Any exception stops the whole request before devices.xml is saved. Directories
            // already deleted for earlier controllers stay deleted.
            try
            {
                var doc = new XmlDocument();
                var command = (Command)args[0];

                string path = command.Parameters[0].Value.ToString();
                doc.Load(Path.Combine(path, "devices.xml"));
                XmlNodeList controllerNodes = doc.SelectNodes("//controller");

                var fileNames = new List<string>();

                foreach (XmlNode controllerNode in controllerNodes)
                {
                    XmlNode filesNode = controllerNode.SelectSingleNode("descendant::files");
                    // Controllers without a files element are left untouched.
                    if (filesNode == null) continue;

                    // The first child of files is the CAF entry; its path is relative to the
                    // project directory.
                    string cafRelativePath = filesNode.FirstChild.Attributes["path"].Value;
                    string cafPath = Path.Combine(path, cafRelativePath);
                    CafFile caf = new CafFile(cafPath);
                    FileInfo cafFile = new FileInfo(cafPath);
                    CafUpdates updates = new CafUpdates
                    {
                        ControlSequenceEnabled = controllerNode.Attributes["logicEnable"].Value == "true"
                    };
                    caf.ConvertToBinary(updates, null, cafFile.DirectoryName);

                    // byte.Parse throws for a version outside 0 to 255, and that aborts every
                    // remaining controller.
                    DevicePackage controller = CacheFactory.Instance.DeviceCache.GetLatestPackageByProductCodeAndVersions(controllerNode.Attributes["model"].Value, byte.Parse(caf.DmcsVersion), byte.Parse(caf.AcsVersion));
                    if (controller == null)
                    {
                        // The controller stays in devices.xml without files, and the whole CAF
                        // directory is removed recursively.
                        filesNode.ParentNode.RemoveChild(filesNode);
                        Directory.Delete(Directory.GetParent(cafPath).FullName, true);
                        Trace.WriteLine(TraceLevel.Error, "Missing package file  " + caf.ProductCode, "SynchronizationAgent", "PopulateMapDownloadData");
                        continue;
                    }

                    // A communication mismatch is dropped the same way. Only exceptions inside the
                    // validation are traced.
                    if (!ValidCafCommunicationData(caf, controllerNode, controller.DeviceData.FieldController.FcBusCommunicationIdentifier))
                    {
                        filesNode.ParentNode.RemoveChild(filesNode);
                        Directory.Delete(Directory.GetParent(cafPath).FullName, true);
                        continue;
                    }

                    ((XmlElement)controllerNode).SetAttribute("ACS", caf.AcsVersion);
                    ((XmlElement)controllerNode).SetAttribute("DMCS", caf.DmcsVersion);
                    ((XmlElement)controllerNode).SetAttribute("logicEnable", caf.GetControlLogicEnabled());
                    ((XmlElement)filesNode.FirstChild).SetAttribute("path", cafRelativePath.Replace(cafFile.Name, "archive.moz"));

                    // Lowercased with a fixed culture so the attribute is always "true" or "false"
                    // whatever the server culture.
                    bool background = controller.DeviceData.FieldController.TransferToDeviceType == TransferToDeviceType.BackgroundAndSwitch;
                    ((XmlElement)controllerNode).SetAttribute("background", background.ToString().ToLower(new CultureInfo("en-US")));
                    if (background)
                    {
                        // fileNames is shared across controllers, so each background resource is
                        // written only once per request.
                        StoreBackgroundData(controller, path, filesNode, fileNames, Path.GetDirectoryName(cafPath), Path.GetDirectoryName(cafRelativePath), caf);
                    }

                    // Only archive.moz stays referenced after conversion, so the source CAF and
                    // archive.moi are removed.
                    File.Delete(cafPath);
                    File.Delete(Path.Combine(cafFile.DirectoryName, "archive.moi")); 
                }

                // Saved once, after every controller has been processed.
                doc.Save(Path.Combine(path, "devices.xml"));
            }
            catch (Exception ex)
            {
                Trace.WriteLine(TraceLevel.Error, ex.Message, "SynchronizationAgent", "PopulateMapDownloadData");
                return new StatusResult(Status.WS_UnknownError, ex.Message);
            }

            return 0;
        }

        /// <summary>
        /// Download background files to their proper location in the project directory
        /// </summary>
        /// <param name="devicePackage">The Controller package being operated on.</param>
        /// <param name="path">The root project directory being operated on.</param>
        /// <param name="filesNode">The parent file node we are operating on in the xml document.</param>
        /// <param name="filenames">A list of already downloaded background file names being processed.</param>
        /// <param name="provisioningFileDirectory">The directory to which the provisioning file will be downloaded.</param>
        /// <param name="provisioningRelativeFileDirectory">The relative path from the project files directory to the provisioning file.</param>
        /// <param name="caf">The caf being operated on.</param>
        private void StoreBackgroundData(DevicePackage devicePackage, string path, XmlNode filesNode, List<string> filenames, 
                                         string provisioningFileDirectory, string provisioningRelativeFileDirectory, CafFile caf)
        {
            // pull the background data out and store it in the proper location 
            var strategy = devicePackage.LoadStrategy;
            // Resources that do not parse as versioned resources are skipped.
            foreach (string bkFile in strategy.GetAllResources())
            {
                DeviceResource resource = DeviceResource.ParseVersionedResource(strategy, bkFile);

                if (resource == null) continue;

                string bkFileName = resource.Name;
                // Background files go to one shared files directory under the project, not to the
                // controller's own directory.
                string fileName = Path.Combine(path, @"files", bkFileName);

                XmlElement fileNode = filesNode.OwnerDocument.CreateElement("file");
                filesNode.AppendChild(fileNode);
                fileNode.SetAttribute("id", ((int)resource.FileOid).ToString());
                // Example: path "C:\p" and file "C:\p\files\a.bin" give "\files\a.bin".
                fileNode.SetAttribute("path", fileName.Replace(path, string.Empty));

                // The file element is added for every controller. Only the disk write is skipped
                // when the name was already written.
                if (!filenames.Contains(bkFileName))
                {
                    // FileMode.Create overwrites a file left by an earlier request.
                    using (FileStream fs = File.Open(fileName, FileMode.Create))
                    {
                        strategy.GetStream(bkFileName).CopyTo(fs);
                    }
                    filenames.Add(bkFileName);
                }
            }

            // RetrieveProvisioningData runs only for dynamic-device controllers. The entry is
            // added only when at least one resource was written.
            if (devicePackage.DeviceData.FieldController.ProvisioningCapability.ProvisioningCapabilityValue == ProvisioningCapabilityValue.DynamicDevicesSupported &&
                RetrieveProvisioningData(caf, Path.Combine(provisioningFileDirectory, "provisioning.pkg")))
            {
                XmlElement fileNode = filesNode.OwnerDocument.CreateElement("file");
                filesNode.AppendChild(fileNode);
                fileNode.SetAttribute("id", 30.ToString());
                // Unlike the background files, the provisioning package sits in the controller's
                // own CAF directory.
                fileNode.SetAttribute("path", Path.Combine(provisioningRelativeFileDirectory, "provisioning.pkg"));
                fileNode.SetAttribute("minimumVersion", devicePackage.DeviceData.FieldController.ProvisioningCapability.MinimumVersion.ToString());
            }
        }

        /// <summary>
        /// Validate the caf file specifies that the caf matches the controller
        /// </summary>
        /// <param name="caf">The caf file.</param>
        /// <param name="controller">The Controller Xml object.</param>
        /// <param name="communicationType">Describes how the client connects to the controller.</param>
        /// <returns>Returns true if the caf is valid for the specified controller, otherwise false.</returns>
        internal bool ValidCafCommunicationData(CafFile caf, XmlNode controller, FcBusCommunicationIdentifierSet communicationType)
        {
            // validate the caf
            try
            {
                // MAC-address controllers match on the MSTP MAC address only. All others must
                // match on instance, controller number, and either DHCP or the static IP address,
                // mask and router. All comparisons are exact string matches.
                if (communicationType == FcBusCommunicationIdentifierSet.MacAddress)
                {
                    controller = controller.SelectSingleNode("descendant::mstpCommunication");
                    if (caf.MacAddress != controller.Attributes["macAddress"].Value) return false;
                }
                else
                {
                    if (caf.Instance != controller.Attributes["instance"].Value) return false;

                    // is controller number a part of the caf devices?
                    controller = controller.SelectSingleNode("descendant::ethernetCommunication");
                    if (caf.ControllerNumber != controller.Attributes["controllerNumber"].Value) return false;

                    // do the ip's match?
                    if (caf.DhcpEnabled)
                    {
                        // With DHCP the static IP attributes are not compared.
                        if (controller.Attributes["DHCP"].Value != "true") return false;
                    }
                    else if (caf.IpAddress != controller.Attributes["IpAddress"].Value ||
                             caf.IpMask != controller.Attributes["IpMask"].Value ||
                             caf.IpRouter != controller.Attributes["IpRouter"].Value)
                    {
                        return false;
                    }
                }
            }
            catch
            {
                // jump away if the caf file doesn't meet the schema requirements
                Trace.WriteLine(TraceLevel.Error, "missing caf attributes", "SynchronizationAgent", "ValidCafCommunicationData");
                // A missing node or attribute throws and is reported as a mismatch.
                return false;
            }

            return true;
        }

        /// <summary>
        /// Query package files for the specified controller hardware and sab licenses for the associated project directory
        /// </summary>
        /// <param name="args">The product code, optional dmcs and acs version pair, a caf path, and a flag indicating whether to allow non-licensed controllers.</param>
        /// <returns>Returns the controller hardware package and any sab licensed packages.</returns>
        private object GetControllerPackageData(object[] args)
        {
            // There is no try/catch here, so cast and index errors leave Execute. Positions 1 and
            // 2 must exist, but they may hold null.
            var command = (Command)args[0];
            string productCode = command.Parameters[0].Value.ToString();
            string dmcsString = command.Parameters[1]?.Value.ToString();
            string acsString = command.Parameters[2]?.Value.ToString();

            var cafPath = command.Parameters.Length > 3 ? command.Parameters[3]?.Value.ToString() : null;
            var allowNonLicensed = command.Parameters.Length > 4 ? (bool)command.Parameters[4]?.Value : false;

            // An empty product code returns null rather than a package result.
            if (string.IsNullOrEmpty(productCode)) return null;

            byte? dmcsVersion = null;
            byte? acsVersion = null;

            if (byte.TryParse(dmcsString, out byte value))
                dmcsVersion = value;
            if (byte.TryParse(acsString, out value))
                acsVersion = value;

            DevicePackage controllerPackage = CacheFactory.Instance.DeviceCache.GetLatestPackageByProductCodeAndVersions(productCode, acsVersion, dmcsVersion);
            // The version-independent lookup is used only when the caller allows non-licensed
            // controllers.
            if ((controllerPackage == null) && allowNonLicensed)
                controllerPackage = CacheFactory.Instance.DeviceCache.GetLatestPackageByProductCode(productCode);
            Licenses[] licenses = null;
            // SA Bus licenses stay null without a CAF path.
            if (!string.IsNullOrEmpty(cafPath))
                licenses = GetSaBusLicensesForDevice(cafPath);

            // When no package is found, Hardware and Licenses are null but SABLicenses is still
            // returned.
            return new Result.FieldControllerPackage
            {
                Hardware = controllerPackage?.DeviceData,
                Licenses = controllerPackage?.Licenses,
                SABLicenses = licenses
            };
        }

        /// <summary>
        /// Returns all the licenses of the SA Bus package files of the caf
        /// </summary>
        /// <returns>Returns an array of Licenses</returns>
        protected static Licenses[] GetSaBusLicensesForDevice(string sCafPath)
        {
            var packageList = new List<Licenses>();
            // One Licenses entry is produced per GSAB model and revision pair, in the order
            // returned.
            foreach (var gsabLicense in CafDocumentUtil.GetGSABModelsAndRevisions(sCafPath))
            {
                DevicePackage gsabPackage = CacheFactory.Instance.DeviceCache.GetLatestGenericInterfacePackage(gsabLicense.Item1, gsabLicense.Item2);
                packageList.Add(gsabPackage.Licenses);
            }
            return packageList.ToArray();
        }

        /// <summary>
        /// Determines the Service Tool sab provisioning data from a legacy caf.
        /// </summary>
        /// <returns>Returns true if one or more resources are copied into the target file; otherwise false, for unprovisionable device types.</returns>
        private object GetSabProvisioningData(object[] args)
        {
            try
            {
                // args[0] is the CAF path and args[1] is the target package path. ReadCaf loads
                // the CAF before the resources are read. Any failure is logged and returns false,
                // the same answer as an unprovisionable device.
                var caf = new CafFile(args[0].ToString());
                caf.ReadCaf();
                return RetrieveProvisioningData(caf, args[1].ToString());
            }
            catch (Exception ex)
            {
                Trace.WriteLine(TraceLevel.Error, ex.Message, "SynchronizationAgent", "GetSabProvisioningData");
                return false;
            }
        }

        /// <summary>
        /// Retrieves the Service Tool sab provisioning data from a file-based caf.
        /// </summary>
        /// <returns>Returns true if one or more resources are copied into the target file; otherwise false, for unprovisionable device types.</returns>
        private bool RetrieveProvisioningData(CafFile caf, string sabProvisoningFile)
        {
            DeviceInfo device = new DeviceInfo(1u)
            {
                DataRetrievalStrategy = new FileDataRetrievalStrategy(caf.CafDocument)
            };
            var resources = device.GetProvisioningResources();
            // The package file is created only when there is at least one resource. With none,
            // nothing is written.
            if (resources.Any())
            {
                using (SEPackWrapper pkg = new SEPackWrapper(sabProvisoningFile))
                {
                    foreach (DeviceResource resource in resources)
                    {
                        // yuck... Service Tool wants provisioning resources named such that sorting them the same was as they were 
                        // originally appended is to attach the provisioning resource.
                        pkg.AddFile(resource.GetProvisioningResource().Identifier, resource.GetStream());
                    }

                    string writtenName = caf.ProductCode + "/0/0.0.0.0/TOC/pkg";
                    pkg.WriteIndex(writtenName);
                }

                return true;
            }

            return false;
        }

        private object GetRadioPackageFileVersions(RequestArgs command)
        {
            try
            {
                string productCode = (string) command.Parameters[0];
                PackageResourceInformationQuery query;

                // A value that parses as a ushort selects by category id; anything else is used as
                // a category name. "12" queries id 12, while "70000" is too large for a ushort and
                // is queried as a name.
                if (ushort.TryParse((string) command.Parameters[1], out var categoryId))
                {
                    query = PackageResourceInformationQuery.CreateRadioPackageResourceQuery(productCode, categoryId);
                }
                else
                {
                    string categoryName = (string) command.Parameters[1];

                    query = PackageResourceInformationQuery.CreateRadioPackageResourceQuery(productCode, categoryName);
                }

                return query.Execute();
            }
            catch (InvalidCastException ex)
            {
                return new StatusResult(Status.WS_InvalidParameter, ex.Message);
            }
            catch (Exception ex)
            {
                return new StatusResult(Status.WS_UnknownError, ex.Message);
            }
        }

        /// <summary>
        /// Only parameter 0 is validated. A missing parameter 1 or 2 throws inside the try and
        /// returns WS_UnknownError.
        /// </summary>
        private object GetProvisioningPackageNecessity(RequestArgs command)
        {
            // check parameters
            if (command.Parameters.Length < 1 || !(command.Parameters[0] is string))
            {
                return new StatusResult(Status.WS_InvalidParameter, "Expected string as first command parameter");
            }

            try
            {
                // Use the first parameter (COMM CAF) to determine the device and whether or not provisioning is supported.
                string sCommCafPath = (string)command.Parameters[0];
                // Enum.Parse is case-sensitive. An unknown name throws ArgumentException.
                FcBusCommunicationIdentifierSet fcCommunicationIdentifierSet = (FcBusCommunicationIdentifierSet)Enum.Parse(typeof(FcBusCommunicationIdentifierSet), (string)command.Parameters[1]);

                var downloadRules = new DownloadRules();
                DeviceInfo device = new DeviceInfo(0)   // Doesn't matter what we send since we're overriding the original intention of the constructor argument.
                {
                    DataRetrievalStrategy = new FileDataRetrievalStrategy(sCommCafPath, "")
                };

                var resources = device.GetProvisioningResources();
                // Select is lazy, so GetProvisioningResource runs when the rules enumerate the
                // sequence.
                var provisioningIdentifiers = resources.Select((resource) => resource.GetProvisioningResource());

                NeccessityType necessityType;
                string sLog;
                switch (fcCommunicationIdentifierSet)
                {
                    case FcBusCommunicationIdentifierSet.MacAddress:
                        // The MAC address must fit in a ushort (0 to 65535), and the instance is
                        // passed as 0.
                        necessityType = downloadRules.GetRemotePackageNecessityAssumedFeasible(provisioningIdentifiers, ushort.Parse((string)command.Parameters[2]), 0u, fcCommunicationIdentifierSet, out sLog);
                        break;
                    case FcBusCommunicationIdentifierSet.InstanceNumber:
                        // The instance number is parsed as a uint, and the MAC address is passed
                        // as 0.
                        necessityType = downloadRules.GetRemotePackageNecessityAssumedFeasible(provisioningIdentifiers, 0, uint.Parse((string)command.Parameters[2]), fcCommunicationIdentifierSet, out sLog);
                        break;
                    default:
                        // Other identifier sets throw and are returned as WS_UnknownError.
                        throw new NotImplementedException(string.Format("{0} is not implemented for {1}", fcCommunicationIdentifierSet, "GetProvisioningPackageNecessity"));
                }

                Trace.WriteLine(TraceLevel.Info, string.Format("Result: {0}, {1}", necessityType, sLog), "SynchronizationAgent", "GetProvisioningPackageNecessity");
                // Collapses the necessity to yes or no. Unknown counts as yes, so doubt leads to
                // sending the package; Optional counts as no.
                switch (necessityType)
                {
                    case NeccessityType.Unnecessary:
                    case NeccessityType.Unfeasible:
                    case NeccessityType.Optional:
                        return false;

                    case NeccessityType.Required:
                    case NeccessityType.Recommended:
                    case NeccessityType.Unknown:
                        return true;
                }
                // Reached only for a value not listed above, and then caught below.
                throw new NotImplementedException(string.Format("Unsure of how to convert {0} to a yes/no answer for {1}", necessityType, "GetProvisioningPackageNecessity"));
            }
            catch (Exception ex)
            {
                return new StatusResult(Status.WS_UnknownError, ex.Message);
            }
        }

        /// <summary>
        /// Called from DatabaseUpdate utility to update the cache we the specified parameters
        /// </summary>
        /// <returns>A GarvevexList of updated device (package) keys</returns>
        private object UpdateDeviceCache(RequestArgs command)
        {
            try
            {
                // Every parameter is passed on as a string.
                string[] parameters = Array.ConvertAll(command.Parameters, StringUtil.ConvertToString);
                IList<string> updateCache = CacheFactory.Instance.DeviceCache.UpdateCache(parameters);
                int updateCacheCount = updateCache.Count;

                // With no changes, callers get a success StatusResult instead of an empty list.
                if (updateCacheCount <= 0) return new StatusResult(Status.WS_Success); // no changes

                GarvevexList updatedPackages = new GarvevexList(updateCacheCount);

                foreach (string key in updateCache)
                {
                    updatedPackages.Add(key);
                }

                return updatedPackages;
            }
            catch (Exception ex)
            {
                return new StatusResult(Status.WS_UnknownError, ex.Message);
            }
        }
    }
}
