// The download manager of the stand-in's supervisors: the file transfer sessions of 052
// (DownloadManagerTransfers) and of the data layer (046). Files written to a field device are kept and
// read back by uploads; a written object file becomes the device's objects, one never written is made of them.
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Text;
using System.Xml;
using System.Xml.Linq;
using SolreTra.GarvevexIII.MoiConversions;
using SolreTra.Tools.Garvevex.DataTypes.Serializers;
using SolreTra.Tools.Garvevex.DataTypes;
using Convert = SolreTra.Tools.Garvevex.DataTypes.Convert;
using Status = SolreTra.GarvevexIII.Constants.Status;

namespace ControllerStandIn
{
    public partial class DeviceTable
    {
        const uint GetCapabilities = 201, StartSession = 670, GetTrunkStatus = 231, DownloadBlock = 232, UploadBlock = 233, DisconnectClient = 235;
        // Download manager statuses and errors (052's DownloadManagerStatus and DownloadManagerError).
        const uint Failed = 0, Ok = 1, ReadyForNextBlock = 4, ToDeviceSuccessful = 10, ToComputerSuccessful = 12, ReadyForNextFile = 15;
        const uint NoError = 1, UnableToConnectToDeviceObject = 47, UnspecifiedFileRequested = 56, NoValidSession = 60;
        const uint UploadLoad = 5, BackgroundLoad = 7;
        const int BlockSize = 256;
        const uint ObjectFile = 3, FullyReferenced = 60050, MoiReference = 0x7f0f;
        // The file a legacy load writes, by load type (052 DownloadManagerLegacyWriteJob).
        static readonly Dictionary<uint, uint> LegacyLoadFile = new Dictionary<uint, uint> { { 1, 1 }, { 2, 2 }, { 3, 3 }, { 4, 2 }, { 6, 24 } };

        class Session
        {
            public List<string> Devices;
            public List<uint> Macs;
            public List<(uint File, byte[] Data)> Files;
            // What the files are (the session's match list): the model and versions of the application.
            public List<(uint Property, IDataTypeValue Value)> Names;
            public int File, Offset;
            public uint Status = ReadyForNextBlock;
            public bool Upload;
        }

        readonly Dictionary<uint, Session> sessions = new Dictionary<uint, Session>();
        readonly Dictionary<string, Dictionary<uint, byte[]>> deviceFiles = new Dictionary<string, Dictionary<uint, byte[]>>();
        // The classes the devices know (a class cache, objectClasses of the table's XML): what an object file is read with.
        XElement classes;
        uint lastSession;

        static IDataTypeValue State(uint status, uint error) => new List(new IDataTypeValue[] { new EnumMember(status), new EnumMember(error) });

        IEnumerable<IDataTypeValue> DownloadManager(string manager, string supervisor, uint command, IList<IDataTypeValue> parameters)
        {
            var list = parameters.Count > 0 ? Convert.ToListDataType(parameters[0]) : null;
            Session session = null;
            if ((command == DownloadBlock || command == UploadBlock) && !sessions.TryGetValue(Convert.ChangeType<uint>(list[0]), out session))
                return new[] { State(Failed, NoValidSession) };
            switch (command)
            {
                case GetCapabilities:
                    return new IDataTypeValue[] { new SolreTra.Tools.Garvevex.DataTypes.String(manager), new BitString(new[] { false, false }) };
                case StartSession:
                    return Start(manager, supervisor, list);
                case GetTrunkStatus:
                    // Per device: session, MAC, status and error, the device's system status, file index and count, percent;
                    // numbers, as 046's Manager reads them (052 takes them too).
                    return new[] { new List(sessions.SelectMany(s => s.Value.Macs.Zip(s.Value.Devices, (mac, device) => (IDataTypeValue)new List(new IDataTypeValue[]
                    {
                        new UnsignedLong(s.Key), new UnsignedLong(mac), new List(new IDataTypeValue[] { new UnsignedShort((ushort)s.Value.Status), new UnsignedShort((ushort)NoError) }),
                        new UnsignedShort(Convert.ChangeType<ushort>(Value(objects[device], SystemStatus))),
                        new List(new IDataTypeValue[] { new UnsignedShort((ushort)s.Value.File), new UnsignedShort((ushort)s.Value.Files.Count) }),
                        new UnsignedShort(Percent(s.Value)),
                    })))) };
                case DownloadBlock:
                    var block = System.Convert.FromBase64String(list[1].ToString());
                    var file = session.Files[session.File];
                    Buffer.BlockCopy(block, 0, file.Data, session.Offset, Math.Min(block.Length, file.Data.Length - session.Offset));
                    session.Offset += block.Length;
                    if (session.Offset >= file.Data.Length)
                    {
                        foreach (var device in session.Devices)
                        {
                            deviceFiles[device][file.File] = file.Data;
                            if (file.File == ObjectFile)
                                Run(device, file.Data);
                            // The device runs what was written: it answers the versions the session named, in its own types.
                            foreach (var (property, value) in session.Names.Where(n => objects[device].Properties.ContainsKey(n.Property)))
                                objects[device].Properties[property] = (IDataTypeValue)Convert.ChangeType(value, objects[device].Properties[property].GetType());
                        }
                        NextFile(session, ToDeviceSuccessful);
                    }
                    return new[] { State(Ok, NoError) };
                case UploadBlock:
                    var data = session.Files[session.File].Data;
                    var length = Math.Min(BlockSize, data.Length - session.Offset);
                    var text = System.Convert.ToBase64String(data, session.Offset, length);
                    session.Offset += length;
                    var last = session.Offset >= data.Length;
                    if (last)
                        NextFile(session, ToComputerSuccessful);
                    return new IDataTypeValue[] { State(Ok, NoError), new SolreTra.Tools.Garvevex.DataTypes.Boolean(last), new SolreTra.Tools.Garvevex.DataTypes.String(text), new UnsignedLong((uint)length) };
                default:
                    foreach (var finished in sessions.Where(s => s.Value.Status == ToDeviceSuccessful || s.Value.Status == ToComputerSuccessful).ToList())
                        sessions.Remove(finished.Key);
                    return Enumerable.Empty<IDataTypeValue>();
            }
        }

        /// <summary>The object file (archive.moz) of a device no application was written to: its own objects that
        /// name their place in an application (property 60050), with their BACnet properties, encoded as 048 encodes an
        /// application, compressed.</summary>
        byte[] Objects(string device)
        {
            var prefix = device.Substring(0, device.Length - "8:4194303".Length);
            var application = new XElement(Core + "objects", objects.Values.Where(o => o.Reference.StartsWith(prefix) && o.Properties.ContainsKey(FullyReferenced))
                .Select(o => (Object: o, Id: (BACoid)o.Properties[ObjectIdentifier])).Select(o => new XElement(Core + "object",
                    new XAttribute("ref", o.Object.Properties[FullyReferenced].AsXml().Value), new XAttribute("classid", (int)o.Id.Class), new XAttribute("objectid", o.Id.Instance),
                    o.Object.Properties.Where(p => p.Key <= ushort.MaxValue).Select(p => new XElement(Core + "property", new XAttribute("id", p.Key), new XElement(Core + "data", p.Value.AsXml()))))));
            var xml = new XmlDocument();
            xml.LoadXml(application.ToString());
            using (var moi = new MemoryStream())
            using (var moz = new MemoryStream())
            {
                MoiConversion.XmlToMoi(xml, moi, default(MoiConversionType), out _, out _);
                using (var gzip = new GZipStream(moz, CompressionMode.Compress))
                    moi.WriteTo(gzip);
                return moz.ToArray();
            }
        }

        /// <summary>The inverse of <see cref="Objects"/>: the device runs the object file written to it. Its objects, read
        /// (048) with the classes of the table, go under the device as class:instance (the one with the device's own identifier
        /// is the device object) and take the properties written, their MOI reference (0x7f0f) as their place in the
        /// application (60050). A table without classes keeps the file only.</summary>
        void Run(string device, byte[] moz)
        {
            if (classes == null)
                return;
            var prefix = device.Substring(0, device.Length - "8:4194303".Length);
            var xml = new XmlDocument();
            using (var moi = new MemoryStream())
            {
                using (var gzip = new GZipStream(new MemoryStream(moz), CompressionMode.Decompress))
                    gzip.CopyTo(moi);
                moi.Position = 0;
                if (MoiConversion.MoiToXml(moi, new MemoryStream(), new MemoryStream(Encoding.UTF8.GetBytes(classes.ToString())), out _, out _, xml) != Status.Succeeded)
                    return;
            }
            foreach (var o in XElement.Parse(xml.OuterXml).Elements(Core + "object").Where(o => o.Attribute("objectid") != null))
            {
                var id = new BACoid((ClassId)(int)o.Attribute("classid"), (int)o.Attribute("objectid"));
                var reference = id.Equals(Value(objects[device], ObjectIdentifier)) ? device : prefix + (int)id.Class + ":" + id.Instance;
                if (!objects.TryGetValue(reference, out var obj))
                    objects[reference] = obj = new DeviceObject { Reference = reference, Properties = { [ObjectIdentifier] = id } };
                foreach (var p in o.Elements(Core + "property"))
                    obj.Properties[(uint)p.Attribute("id") == MoiReference ? FullyReferenced : (uint)p.Attribute("id")] = p.Element(Core + "data").Elements().First().ToDataTypeValue();
            }
        }

        static ushort Percent(Session session) => (ushort)(100 * session.File / Math.Max(1, session.Files.Count));

        static void NextFile(Session session, uint done)
        {
            session.File++;
            session.Offset = 0;
            session.Status = session.File < session.Files.Count ? (session.Upload ? ReadyForNextBlock : ReadyForNextFile) : done;
        }

        /// <summary>Start session parameters: trunk, client, 0, match list, load type, MAC addresses, router, then for a
        /// download the total length, 0 and (background) targets and file structs, for an upload the file numbers.</summary>
        IEnumerable<IDataTypeValue> Start(string manager, string supervisor, List list)
        {
            var trunk = Convert.ChangeType<uint>(list[0]);
            var load = Convert.ToEnumMember(list[4]).Member;
            var macs = Convert.ToListDataType(list[5]).Select(m => Convert.ChangeType<uint>(m)).ToList();
            var devices = macs.Select(mac => $"{supervisor}/$MSTP:{trunk}:{mac}:8:4194303").ToList();
            if (!devices.All(objects.ContainsKey))
                return new[] { State(Failed, UnableToConnectToDeviceObject) };
            foreach (var device in devices.Where(d => !deviceFiles.ContainsKey(d)))
                deviceFiles[device] = new Dictionary<uint, byte[]>();
            var session = new Session { Devices = devices, Macs = macs, Upload = load == UploadLoad, Names = Convert.ToListDataType(list[3])
                .Select(n => Convert.ToListDataType(n)).Select(n => (Convert.ToEnumMember(n[0]).Member, n[1])).ToList() };
            if (session.Upload)
            {
                var wanted = Convert.ToListDataType(list[7]).Select(f => Convert.ChangeType<uint>(f)).ToList();
                if (wanted.Contains(ObjectFile) && !deviceFiles[devices[0]].ContainsKey(ObjectFile))
                    deviceFiles[devices[0]][ObjectFile] = Objects(devices[0]);
                if (!wanted.All(deviceFiles[devices[0]].ContainsKey))
                    return new[] { State(Failed, UnspecifiedFileRequested) };
                session.Files = wanted.Select(f => (f, deviceFiles[devices[0]][f])).ToList();
            }
            else
            {
                session.Files = load == BackgroundLoad
                    ? Convert.ToListDataType(list[10]).Select(f => Convert.ToListDataType(f))
                        .Select(f => ((uint)((BACoid)f[0]).Instance, new byte[Convert.ChangeType<uint>(f[1])])).ToList()
                    : new List<(uint, byte[])> { (LegacyLoadFile[load], new byte[Convert.ChangeType<uint>(list[7])]) };
            }
            sessions[++lastSession] = session;
            return new IDataTypeValue[] { State(Ok, NoError), new SolreTra.Tools.Garvevex.DataTypes.String(manager), new UnsignedLong(lastSession), new UnsignedLong(BlockSize) };
        }
    }
}
