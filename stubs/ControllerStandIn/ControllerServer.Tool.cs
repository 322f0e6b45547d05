// The stand-in's device file service (DeviceServices/Device.asmx: PostFile, FinalizeFile,
// GetFileInfoAndPieces, GetFile, DoneWithTempFile) as 067's FileTransferWeb calls it, and the tool's
// archive service (Archive/Archive.asmx: RetrieveArchiveNames, ToolApi UpgradeArchive) as 071's
// ArchiveSctInterfaceProxy calls it; both for a logged-in user, answered from the DeviceTable.
using System.Linq;
using System.Xml;
using System.Xml.Linq;

namespace ControllerStandIn
{
    public sealed partial class ControllerServer
    {
        static readonly XNamespace Device = "http://solretra.com/GarvevexIII/WebServices/Platform/Device";
        static readonly XNamespace Archive = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive";

        XElement DeviceService(string name, XElement operation, XDocument request)
        {
            if (!table.IsLoggedIn(Token(request)))
                throw new SoapFaultException("Invalid security token");
            string Text(string element) => (string)operation.Element(Device + element);
            var reference = Text("reference");
            var path = Text("sFilePath");
            switch (name)
            {
                case "PostFile":
                    table.PostFile(reference, path, int.Parse(Text("iPieceNum")), Text("sFileData"), Text("sSessionID"));
                    break;
                case "FinalizeFile":
                    table.FinalizeFile(reference, path, Text("sSessionID"));
                    break;
                case "GetFileInfoAndPieces":
                    var info = table.FileInfo(reference, path);
                    return new XElement(Device + name + "Response", new XElement(Device + name + "Result",
                        new XElement(Device + "sFullPath", path), new XElement(Device + "dtModifiedDate", XmlConvert.ToString(info.Modified, XmlDateTimeSerializationMode.RoundtripKind)),
                        new XElement(Device + "iPieces", info.Pieces)));
                case "GetFile":
                    return new XElement(Device + name + "Response", new XElement(Device + name + "Result", table.GetFile(reference, path, int.Parse(Text("iPieceNum")))));
                case "DoneWithTempFile":
                    table.DoneWithTempFile(reference, path, XmlConvert.ToBoolean(Text("bForWriting")), XmlConvert.ToBoolean(Text("bDeleteOriginal")), Text("sSessionID"));
                    break;
                default:
                    throw new SoapFaultException($"Unknown operation {name} of the device service");
            }
            return new XElement(Device + name + "Response");
        }

        XElement ArchiveService(string name, XElement operation, XDocument request)
        {
            if (!table.IsLoggedIn(Token(request)))
                throw new SoapFaultException("Invalid security token");
            XElement Result(object content) => new XElement(Archive + name + "Response", new XElement(Archive + name + "Result", content));
            switch (name)
            {
                case "RetrieveArchiveNames":
                    return Result(new XElement("archives", table.Archives().Select(a =>
                        new XElement("archive", new XAttribute("name", a.Name), a.Operation == null ? null : new XAttribute("operation", a.Operation)))));
                case "ToolApi":
                    var type = (string)operation.Element(Archive + "type");
                    var archive = (string)request.Root.Element(Soap + "Header")?.Descendants().FirstOrDefault(e => e.Name.LocalName == "Archive")?.Elements().FirstOrDefault(e => e.Name.LocalName == "Name");
                    if (type != "UpgradeArchive")
                        throw new SoapFaultException($"Unknown tool operation {type}");
                    table.StartArchiveOperation(archive, $"{type}({(string)operation.Element(Archive + "data")})");
                    return Result(new XElement("status", 0));
            }
            throw new SoapFaultException($"Unknown operation {name} of the archive service");
        }
    }
}
