/*
 * Starts the data access bridge once for every test in the "bridge" collection and sends it XML
 * requests the way 001 builds them. BridgeFixture sets up a temporary folder with a device table,
 * a device package and a CAF file, passes the settings to Bridge.Start, and keeps the result,
 * which each BridgeTests instance checks is 0. Request parses every reply as XML. Tests that need
 * a link call Connected first because the connection state lives in the shared bridge, and
 * ConnectGetStatusAndClose shows discovery failing once the link is closed.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Security.Cryptography;
using System.Text;
using System.Xml;
using System.Xml.Linq;
using ControllerStandIn;
using SolreTra.Garvevex.DataAccess;
using SolreTra.Garvevex.DataAccess.UIBridge;
using Xunit;

namespace SolreTra.Garvevex.DataAccess.Tests
{
    /// <summary>Starts the bridge once, as 001 does, over a device table the managed MCE answers from.</summary>
    public class BridgeFixture : IDisposable
    {
        /// <summary>
        /// One bridge instance serves every test in the collection, so state left by one test, such
        /// as an open connection, is seen by the next.
        /// </summary>
        public readonly DataAccessBridge Bridge = new DataAccessBridge();
        public readonly string StartResult;
        public readonly string Caf;
        /// <summary>
        /// Each fixture gets its own GUID-named folder, which Dispose removes.
        /// </summary>
        readonly string dir = Path.Combine(Path.GetTempPath(), "dataaccess-" + Guid.NewGuid().ToString("N"));

        public BridgeFixture()
        {
            Directory.CreateDirectory(dir);
            // The field device's property 77 is read back as AHU-1, its BACoid gives 8:1004 in
            // discovery, and property 2390 is read and overwritten by GetAndPutAttribute.
            File.WriteAllText(Path.Combine(dir, "devices.xml"),
                "<table xmlns:c='http://solretra.com/GarvevexIII/2002/3/Core'>" +
                "<object ref='SITE:NAE1' type='server' classid='185' name='NAE1'/>" +
                "<object ref='SITE:NAE1/$MSTP:1:4:8:4194303'><property id='77'><c:string>AHU-1</c:string></property>" +
                "<property id='1000000'><c:enum set='425'>5</c:enum></property><property id='70'><c:string>MS-FEC1610-0</c:string></property>" +
                "<property id='75'><c:BACoid id='8'>1004</c:BACoid></property><property id='44'><c:string>10.1.0.2000</c:string></property>" +
                "<property id='4128'><c:unsignedByte>3</c:unsignedByte></property><property id='4129'><c:unsignedByte>2</c:unsignedByte></property><property id='847'><c:enum set='25'>0</c:enum></property>" +
                "<property id='2858'><c:unsignedByte>4</c:unsignedByte></property><property id='6056'><c:unsignedLong>1004</c:unsignedLong></property>" +
                "<property id='4400'><c:enum set='1222'>0</c:enum></property><property id='2390'><c:string>old</c:string></property></object>" +
                "<object ref='SITE:NAE1/$MSTP:1:4:3003:0'><property id='3030'><c:unsignedByte>2</c:unsignedByte></property><property id='3029'><c:unsignedByte>3</c:unsignedByte></property></object>" +
                "</table>");
            Directory.CreateDirectory(Path.Combine(dir, "packages"));
            // A device package as the device cache reads it from DocPath/DevicePackages: device data, licenses and
            // meta.xml, whose Sha256Hash is that of the salt and the files in name order (meta.xml without its hash).
            var files = new SortedDictionary<string, string>(StringComparer.Ordinal)
            {
                ["FEC.xml"] = "<Hardware><FieldController><CodeNumber>MS-FEC1610-0</CodeNumber><HardwareDisableCapability>1</HardwareDisableCapability>" +
                    "<ACSVersion>3</ACSVersion><DMCSVersion>2</DMCSVersion><FCBusCommunicationIdentifier>0</FCBusCommunicationIdentifier>" +
                    "<TransferToDeviceType>2</TransferToDeviceType></FieldController></Hardware>",
                ["licenses.xml"] = "<Licenses><License version='1'>FEC-Standard</License></Licenses>",
                ["meta.xml"] = "<PackageInfo Name='FEC' PackageType='Device' BuildNumber='1.0.0.1' BuildDateTime='2020-01-01T00:00:00' Sha256Hash=\"@SHA256HASH@\"/>",
            };
            // string.Concat reads files.Values while meta.xml still holds @SHA256HASH@, and the
            // ordinal SortedDictionary supplies FEC.xml, licenses.xml, meta.xml in that order.
            // BitConverter yields dash-joined uppercase hex pairs; removing the dashes leaves 64
            // characters for the 32-byte digest.
            using (var sha = SHA256.Create())
                files["meta.xml"] = files["meta.xml"].Replace("@SHA256HASH@", BitConverter.ToString(sha.ComputeHash(
                    Encoding.ASCII.GetBytes("SALT_PLACEHOLDER" + string.Concat(files.Values)))).Replace("-", ""));
            // The CAF 001 sends for download actions: the controller (model, DMCS and ACS version) without its model number.
            Caf = Path.Combine(dir, "app.caf");
            using (var zip = ZipFile.Open(Caf, ZipArchiveMode.Create))
            using (var writer = new StreamWriter(zip.CreateEntry("app.xml").Open()))
                writer.Write("<objects xmlns='http://solretra.com/GarvevexIII/2002/3/Core'><object ref='8-1' classid='8'><property id='3059'><data><string>MS-FEC1610-0</string></data></property>" +
                    "<property id='3058'><data><unsignedByte>2</unsignedByte></data></property><property id='3029'><data><unsignedByte>3</unsignedByte></data></property></object></objects>");
            // The package zip holds the three files exactly as hashed, so changing any of their
            // text after the hash step would break the match.
            Directory.CreateDirectory(Path.Combine(dir, "DevicePackages"));
            using (var zip = ZipFile.Open(Path.Combine(dir, "DevicePackages", "fec.zip"), ZipArchiveMode.Create))
                foreach (var file in files)
                    using (var writer = new StreamWriter(zip.CreateEntry(file.Key).Open()))
                        writer.Write(file.Value);
            // Each setting is a name and a value joined by '*'. The paths point the bridge's
            // assembly, document, function-file and release-mode package locations at the
            // temporary folder made above.
            string[] settings =
            {
                "da.AssemblyPath*" + dir, "da.DocPath*" + dir, "da.DataSourceAddressResolution.FunctionFile*" + Path.Combine(dir, "Function.xml"),
                "da.DataSourceAddressResolution.CommunicateThruSiteDirector*false", "FdbDataBaseName*FDB", "da.FdbServerHostname*127.0.0.1",
                "FdbConnectionInfoPath*" + Path.Combine(dir, "FdbConnection.Info"), "da.TraceLevel*3", "da.SyncAgent.RootSubDir*sync",
                "da.SyncAgent.Trace.SubDir*trace", "da.SyncAgent.Serialization.SubDir*ser", "da.SyncAgent.Serialization.File*ser.xml",
                "da.SyncAgent.DownloadObjects.DownloadFileSubDir*dl", "da.SyncAgent.DownloadLanguage.DownloadFileSubDir*lang",
                "da.SyncAgent.Upload.UploadFileSubDir*up", "da.releaseModePackagesPath*" + Path.Combine(dir, "packages"),
            };
            // Start returns its status as a string instead of throwing; BridgeTests asserts it
            // trims to 0, so a failed start shows up in every test of the collection.
            StartResult = Bridge.Start(settings);
        }

        public XmlDocument Request(string xml)
        {
            // With XmlResolver set to null, parsing a reply never fetches external DTDs or
            // entities.
            var doc = new XmlDocument { XmlResolver = null };
            doc.LoadXml(Bridge.Request(xml));
            return doc;
        }

        public void Dispose()
        {
            // Stop runs before the folder is deleted, and an IOException from files still in use
            // is ignored so cleanup does not fail the run.
            Bridge.Stop();
            try { Directory.Delete(dir, true); } catch (IOException) { }
        }
    }

    /// <summary>
    /// The collection definition makes xUnit create one BridgeFixture for BridgeTests and
    /// AgentLogTests together, and run those classes one after another rather than in parallel.
    /// </summary>
    [CollectionDefinition("bridge")]
    public class BridgeCollection : ICollectionFixture<BridgeFixture> { }

    /// <summary>The requests are built as 001 (ModMain.vb) builds them.</summary>
    [Collection("bridge")]
    public class BridgeTests
    {
        /// <summary>
        /// The part of the field device's ref in the device table that follows SITE:NAE1.
        /// </summary>
        const string Device = "/$MSTP:1:4:8:4194303";
        readonly BridgeFixture f;

        public BridgeTests(BridgeFixture fixture)
        {
            f = fixture;
            Assert.Equal("0", f.StartResult.Trim());
        }

        static string Blank(FunctionId id)
        {
            // A request carrying only the function id, written as a number, for functions that
            // take no parameters.
            return "<Request><Function Ref=\"{00000000-0000-0000-0000-000000000000}\" Id=\"" + (ushort)id + "\" /></Request>";
        }

        static string Parameter(int id, string inner)
        {
            // Wraps one command parameter as its id plus its typed XML value inside a data
            // element.
            return "<parameter id=\"" + id + "\" internalParm=\"false\"><data>" + inner + "</data></parameter>";
        }

        /// <summary>BuildBlueToothConnectRequest: connection type 0 (Bluetooth), trunk 1.</summary>
        static string Connect()
        {
            // DiscoverBehindABACnetRouter reuses this text and swaps whole parameters with
            // Replace, so each Parameter call here must produce exactly the string that test
            // searches for.
            return "<?xml version=\"1.0\"?><Request><Function Id=\"" + (ushort)FunctionId.PrepareApplicationCommandFunctionality + "\" Ref=\"{}\"><command id=\"1\"><parameters>" +
                Parameter(1, "<enum>0</enum>") + Parameter(2, "<unsignedShort>3</unsignedShort>") + Parameter(3, "<enum>4</enum>") +
                Parameter(4, "<string></string>") + Parameter(5, "<unsignedShort>1</unsignedShort>") + Parameter(6, "<unsignedShort>1</unsignedShort>") +
                Parameter(7, "<unsignedShort>1</unsignedShort>") + Parameter(8, "<array><unsignedByte>0</unsignedByte><unsignedByte>0</unsignedByte><unsignedByte>0</unsignedByte><unsignedByte>0</unsignedByte></array>") +
                Parameter(9, "<unsignedShort>0</unsignedShort>") + Parameter(10, "<unsignedShort>0</unsignedShort>") +
                Parameter(11, "<array><unsignedByte>0</unsignedByte><unsignedByte>0</unsignedByte><unsignedByte>0</unsignedByte><unsignedByte>0</unsignedByte></array>") +
                "</parameters></command></Function></Request>";
        }

        static string Status(XmlDocument reply)
        {
            // Reads the first list element of the first returned parameter, which these tests use
            // as the connection status. A reply without that element throws with the whole reply
            // text, so the failing response is visible.
            var n = reply.SelectSingleNode("/Response/command/parameters/parameter[1]/data/list/listElement[1]"); if (n == null) throw new Exception(reply.OuterXml); return n.InnerText;
        }

        void Connected()
        {
            // A status of 1 after the connect request means the link is up, and later requests in
            // the same test rely on it.
            Assert.Equal("1", Status(f.Request(Connect())));
        }

        [Fact]
        public void ConnectGetStatusAndClose()
        {
            Connected();
            Assert.Equal("1", Status(f.Request(Blank(FunctionId.GetConnectionStatus))));
            var closed = f.Request("<?xml version=\"1.0\"?><Request><Function Id=\"" + (ushort)FunctionId.CloseCommsConnection + "\" Ref=\"00000000-0000-0000-0000-000000000000\"></Function></Request>");
            // Closing reports status 0, after which starting discovery answers code 47 instead of
            // OK.
            Assert.Equal("0", Status(closed));
            Assert.Equal("47", f.Request(Blank(FunctionId.StartDeviceDiscovery)).SelectSingleNode("/Response/StatusResult/@Code").Value);
        }

        [Fact]
        public void DiscoverDevices()
        {
            Connected();
            Assert.Equal("OK", f.Request(Blank(FunctionId.StartDeviceDiscovery)).SelectSingleNode("/Response/StatusResult/@Name").Value);
            var list = f.Request(Blank(FunctionId.GetDiscoveredDeviceList));
            // The reply's first parameter holds enum 1, and its fourth parameter holds the
            // devices, one listElement each.
            Assert.Equal("1", list.SelectSingleNode("/Response/command/parameters/parameter[1]/data/enum").InnerText);
            // ModMain.GetDiscoveredDevices reads each device by position: 0 name, 2 MAC, 3 model, 9 BACoid ("id:instance").
            var device = list.SelectSingleNode("/Response/command/parameters/parameter[4]/data/list/listElement[1]/list").ChildNodes;
            // Index 9 holds a BACoid element; its id attribute and its text join as 8:1004,
            // matching the device table.
            Assert.Equal(new[] { "AHU-1", "4", "5", "8:1004" }, new[] { device[0].InnerText, device[2].InnerText, device[3].InnerText,
                device[9].FirstChild.Attributes["id"].Value + ":" + device[9].InnerText });
            Assert.Equal("OK", f.Request(Blank(FunctionId.CancelDeviceDiscovery)).SelectSingleNode("/Response/StatusResult/@Name").Value);
        }

        /// <summary>BuildBACnetRouterConnectRequest: connection type 3, trunk 0, the router's network number 1 (parameter 10).</summary>
        [Fact]
        public void DiscoverBehindABACnetRouter()
        {
            // Each Replace swaps a whole string built by Parameter, so the text must match
            // Connect's exactly; a parameter whose text differs would stay as in the Bluetooth
            // request.
            Assert.Equal("1", Status(f.Request(Connect().Replace(Parameter(1, "<enum>0</enum>"), Parameter(1, "<enum>3</enum>")).Replace(
                Parameter(5, "<unsignedShort>1</unsignedShort>"), Parameter(5, "<unsignedShort>0</unsignedShort>")).Replace(
                Parameter(10, "<unsignedShort>0</unsignedShort>"), Parameter(10, "<unsignedShort>1</unsignedShort>")))));
            Assert.Equal("OK", f.Request(Blank(FunctionId.StartDeviceDiscovery)).SelectSingleNode("/Response/StatusResult/@Name").Value);
            var device = f.Request(Blank(FunctionId.GetDiscoveredDeviceList)).SelectSingleNode("/Response/command/parameters/parameter[4]/data/list/listElement[1]/list");
            Assert.Equal("AHU-1", device.FirstChild.InnerText);
            // Over BACnet/IP 001 addresses a device by its instance ("/$MSTP:0:i.N").
            Assert.Equal("AHU-1", f.Request("<?xml version=\"1.0\"?><Request><Function Id=\"" + (ushort)FunctionId.GetAttribute + "\" Ref=\"{00000000-0000-0000-0000-000000000000}\">" +
                "<item propertyList=\"77\" reference=\"/$MSTP:0:i.1004:8:4194303\" /></Function></Request>").SelectSingleNode("//property/data/string").InnerText);
        }

        /// <summary>NxE login (BuildGetSupervisorListRequest, then BuildGetSupervisorListNewRequest) against the controller stand-in over HTTP.</summary>
        [Fact]
        public void NxELoginListsSupervisorsAndTrunks()
        {
            // Any connection an earlier test left open is closed first, so the login starts with
            // no link.
            f.Request("<?xml version=\"1.0\"?><Request><Function Id=\"" + (ushort)FunctionId.CloseCommsConnection + "\" Ref=\"00000000-0000-0000-0000-000000000000\"></Function></Request>");
            const string S = "<string xmlns:ns1=\"http://www.w3.org/2001/XMLSchema-instance\">";
            // The controller server loads devices.xml from the test output folder rather than the
            // fixture's folder; it is given port 0, and the port it actually uses is read back
            // through server.Port for the request.
            using (var server = new ControllerServer(DeviceTable.Load(XElement.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "devices.xml"))), 0))
            {
                // The function's arguments follow in order: the controller server's address and
                // port, then two more strings, then a boolean.
                var supervisors = f.Request("<?xml version=\"1.0\"?><Request Mode=\"1\" ><Function Id=\"" + (ushort)FunctionId.GetSupervisorList + "\" Ref=\"00000000-0000-0000-0000-000000000000\">" +
                    S + "127.0.0.1</string>" + S + server.Port + "</string>" + S + "operator</string>" + S + "Stand-in#1</string>" +
                    "<boolean xmlns:ns1=\"http://www.w3.org/2001/XMLSchema-instance\">true</boolean></Function></Request>");
                // The first supervisor listed is the server object SITE:NAE1 from the device
                // table.
                Assert.Equal("SITE:NAE1", supervisors.SelectSingleNode("/Response/listof/list/listElement[1]").InnerText);
                // ModMain.GetTrunkList: trunk number, type (195 or 343 kept), network number, name.
                var trunk = f.Request("<?xml version=\"1.0\"?><Request><Function Id=\"" + (ushort)FunctionId.GetSupervisorListNew + "\" Ref=\"00000000-0000-0000-0000-000000000000\">" +
                    S + "SITE:NAE1</string></Function></Request>").SelectSingleNode("/Response/listof/list/listElement[4]/listof/list").ChildNodes;
                // Only indexes 0, 1 and 3 are compared; the network number at index 2 is not
                // checked.
                Assert.Equal(new[] { "1", "195", "FC Bus 1" }, new[] { trunk[0].InnerText, trunk[1].InnerText, trunk[3].InnerText });
            }
        }

        [Fact]
        public void GetControllerInformation()
        {
            Connected();
            var info = f.Request("<?xml version=\"1.0\"?><Request><Function Id=\"" + (ushort)FunctionId.GetControllerInfo +
                "\" Ref=\"00000000-0000-0000-0000-000000000000\"><unsignedShort>4</unsignedShort><unsignedShort>255</unsignedShort></Function></Request>");
            // ClsControllerInfo.ParseXML: fewer than 27 elements is the MSTP layout, ACS and DMCS version at 22 and 23.
            var elements = info.SelectNodes("/Response/list/listElement");
            Assert.True(elements.Count < 27);
            // Zero-based indexes 21 and 22 are the 22nd and 23rd elements. They return 3 and 2,
            // the ACS and DMCS versions that the package request below passes.
            Assert.Equal(new[] { "AHU-1", "3", "2" }, new[] { elements[0].InnerText, elements[21].InnerText, elements[22].InnerText });
            // BuildGetControllerPackageDataRequest: model, ACS and DMCS version; FieldControllerPackage(result) reads the package found.
            var package = f.Request("<?xml version=\"1.0\"?><Request><Function Id=\"" + (ushort)FunctionId.GetControllerPackageData +
                "\" Ref=\"00000000-0000-0000-0000-000000000000\"><command id=\"1\"><parameters>" + Parameter(1, "<string>MS-FEC1610-0</string>") +
                Parameter(2, "<string>3</string>") + Parameter(3, "<string>2</string>") + "</parameters></command></Function></Request>");
            // Hardware and Licenses are read under the reply root's first child. Their values are
            // those written to FEC.xml and licenses.xml, so the package was found by model
            // MS-FEC1610-0 with ACS 3 and DMCS 2.
            var controller = package.FirstChild.FirstChild["Hardware"]["FieldController"];
            Assert.Equal(new[] { "0", "2", "1" }, new[] { controller["FCBusCommunicationIdentifier"].InnerText,
                controller["TransferToDeviceType"].InnerText, controller["HardwareDisableCapability"].InnerText });
            Assert.Equal("FEC-Standard", package.FirstChild.FirstChild["Licenses"].FirstChild.InnerText);
            // BuildGetDownloadActionsRequest with the CAF: the device (read by MAC) fits its family and ACS version, the CAF lacks the model number.
            var actions = f.Request("<Request><Function Ref=\"{{}}\" Id=\"" + (ushort)FunctionId.GetDownloadActions + "\"><command id=\"1\"><parameters>" +
                Parameter(1, "<string>" + f.Caf + "</string>") + Parameter(2, "<string>4</string>") + Parameter(3, "<string>1004</string>") + "</parameters></command></Function></Request>");
            // 001's DeviceLoadActions reads LoadActions/DeviceLoadAction and takes the one on the FC bus.
            var action = actions.SelectSingleNode("/Response/DeviceLoadActions/LoadActions/DeviceLoadAction[BusType='FCBus']");
            Assert.Equal("4", action["MacAddress"].InnerText);
            // DownloadRules.CanDownloadApplication: main code Unfeasible, and CannotDownloadApplicationDetail tells why.
            var mainCode = action.SelectSingleNode("Actions/DeviceAction[@Type='TransferMainCodeToDevice']");
            Assert.Equal("Unfeasible", mainCode["Neccessity"].InnerText);
            Assert.Contains("not found in CAF file", mainCode["Details"].InnerText);
        }

        [Fact]
        public void GetAndPutAttribute()
        {
            Connected();
            string read = "<?xml version=\"1.0\"?><Request><Function Id=\"" + (ushort)FunctionId.GetAttribute +
                "\" Ref=\"{00000000-0000-0000-0000-000000000000}\"><item propertyList=\"2390\" reference=\"" + Device + "\" /></Function></Request>";
            // The item asks for property 2390 only, so the first string value in the reply is that
            // property.
            Assert.Equal("old", f.Request(read).SelectSingleNode("/Response/items/item/object/property/data/string").InnerText);
            var written = f.Request("<?xml version=\"1.0\"?><Request><Function Id=\"" + (ushort)FunctionId.PutAttribute +
                "\" Ref=\"{00000000-0000-0000-0000-000000000000}\"><object classid=\"862\" ref=\"" + Device + "\"><property id=\"2390\"><data><string>AHU-new</string></data></property></object></Function></Request>");
            // After OK, the same read returns the new value, showing that the write is kept
            // between requests.
            Assert.Equal("OK", written.SelectSingleNode("/Response/StatusResult/@Name").Value);
            Assert.Equal("AHU-new", f.Request(read).SelectSingleNode("/Response/items/item/object/property/data/string").InnerText);
        }

        [Fact]
        public void PutOfAPropertyTheDeviceLacksIsRefused()
        {
            Connected();
            var written = f.Request("<Request><Function Id=\"" + (ushort)FunctionId.PutAttribute + "\" Ref=\"{00000000-0000-0000-0000-000000000000}\"><object classid=\"8\" ref=\"" +
                Device + "\"><property id=\"1138\"><data><boolean>true</boolean></data></property></object></Function></Request>");
            // Property 1138 is absent from the device's entry in the device table, and the put
            // answers with status code 32 instead of OK.
            Assert.Equal("32", written.SelectSingleNode("/Response/StatusResult/@Code").Value);
        }

        [Fact]
        public void RunCommonOperation()
        {
            Connected();
            var reply = f.Request("<?xml version=\"1.0\"?><Request><Function Id=\"" + (ushort)FunctionId.CommonOps + "\" Ref=\"" + Device +
                "\"><command userId=\"5651\"><parameters/></command></Function></Request>");
            // The reply echoes the command's userId, 5651.
            Assert.Equal("5651", reply.SelectSingleNode("/Response/command/@userId").Value);
        }

        [Fact]
        public void UnknownFunctionAndMalformedRequestGiveMissingParameters()
        {
            // An unknown function id such as 999 gets code 50, and a Function element without an
            // Id gets status MissingParameters.
            Assert.Equal("50", f.Request(Blank((FunctionId)999)).SelectSingleNode("/Response/StatusResult/@Code").Value);
            Assert.Equal("MissingParameters", f.Request("<Request><Function Ref=\"{}\"/></Request>").SelectSingleNode("/Response/StatusResult/@Name").Value);
        }
    }
}
