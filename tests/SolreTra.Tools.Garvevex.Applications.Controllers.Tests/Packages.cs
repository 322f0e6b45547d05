/*
 * Builds signed package bundles in a per-instance temp folder and loads them into a PackageManager
 * for the Caf tests. The constructor exports the generated signer's certificate into a
 * Certificates folder, which Load reads before the Packages folder. For each requested version,
 * Load writes a common bundle, a release bundle and two device bundles, then reads every bundle in
 * the folder, including those from Add or an earlier Load. The static XML builders give the class
 * cache and CAF text, which tests also edit directly.
 */
using System;
using System.IO;
using SolreTra.Tools.Packaging;
using SolreTra.Tools.Packaging.Bundles;
using static BundleWriter;
using A = SolreTra.Tools.Garvevex.Constants.AttributeSet;

// Writes the smallest signed packages a CAF job reads (class cache, translations with the 030 plugin,
// validations, signals, default application) into a temporary folder and loads them.
public sealed class Packages : IDisposable
{
    /// <summary>
    /// Namespace of both the class cache and the CAF XML.
    /// </summary>
    public const string Core = "http://solretra.com/GarvevexIII/2002/3/Core";
    /// <summary>
    /// Defaults for Load and CafXml. They match the DMCSVersion 65 and ACSVersion 10 in RootModel.
    /// </summary>
    public const string Family = "65", Version = "10", Standard = "10.4";

    /// <summary>
    /// A GUID-named folder keeps instances apart; Dispose deletes it with all its contents.
    /// </summary>
    readonly string root = Path.Combine(Path.GetTempPath(), "caf-" + Guid.NewGuid().ToString("N"));
    readonly RsaCertificate signer = RsaCertificate.Generate("Controller Tools");

    public Packages()
    {
        System.IO.Directory.CreateDirectory(Path.Combine(root, "Packages"));
        System.IO.Directory.CreateDirectory(Path.Combine(root, "Certificates"));
        // The signer's certificate goes where Load reads certificates from.
        using (var file = System.IO.File.Create(Path.Combine(root, "Certificates", "tools.public.cert"))) signer.Export(file, false);
    }

    public void Dispose() => System.IO.Directory.Delete(root, true);

    // The device family the packages written next are for (a CAF's DMCS version).
    public string DeviceFamily { get; set; } = Family;

    // Signs and adds one more package, read by the next Load.
    public void Add(string name, DirectoryEntry<WritableFileEntry> package) =>
        System.IO.File.WriteAllBytes(Path.Combine(root, "Packages", name + ".bundle"), Write(package, CompressionMethod.Deflate, signer));

    /// <summary>
    /// Builds one property definition: configurable ones get c='1', strings get a stringProp
    /// wrapper, and the default sits in an element named after the type. For example, Prop(A.Name,
    /// "string", "") gives Name's id, c='1', the wrapper and an empty string element.
    /// </summary>
    static string Prop(A id, string type, string value, bool configurable = true) =>
        $"<propertyDefn id='{(int)id}' type='{type}'{(configurable ? " c='1'" : "")}>{(type == "string" ? "<uniqueProp><stringProp/></uniqueProp>" : "")}<{type}>{value}</{type}></propertyDefn>";

    /// <summary>
    /// An empty, configurable array definition whose items have the given type.
    /// </summary>
    static string Array(A id, string type) =>
        $"<propertyDefn id='{(int)id}' type='array' c='1'><uniqueProp><arrayProp type='{type}' size='0'/></uniqueProp><array/></propertyDefn>";

    /// <summary>
    /// Every class begins with property 75 as a BACoid, then FullyReferenced, Name and Description
    /// strings.
    /// </summary>
    static string Common => "<propertyDefn id='75' type='BACoid' c='1'><BACoid id='0'>0</BACoid></propertyDefn>" + Prop(A.FullyReferenced, "string", "") + Prop(A.Name, "string", "") + Prop(A.Description, "string", "");

    // Device 8, control sequence 575, sensor/actuator bus 972, child device 627 with analog points 628.
    public static readonly string ClassCache =
        $"<objectClasses xmlns='{Core}'>" +
        $"<objectClass id='8' classVersion='1.0'><propertyDefns>{Common}{Prop(A.ModelName, "string", "")}{Prop(A.AcsVersion, "unsignedByte", "0")}{Prop(A.DmcsVersion, "unsignedByte", "0")}</propertyDefns><viewDefns/><commandDefns/></objectClass>" +
        $"<objectClass id='398' classVersion='1.0'><propertyDefns>{Common}</propertyDefns><viewDefns/><commandDefns/></objectClass>" +
        $"<objectClass id='575' classVersion='1.0' superClassid='398'><propertyDefns>{Common}{Prop(A.StandardsVersion, "string", "")}{Prop(A.Locale, "enum", "7")}{Prop(A.ControlProgramConnectionStatus, "boolean", "0")}" +
        $"<propertyDefn id='{(int)A.blockList}' type='array' c='1'><uniqueProp><arrayProp type='BACoid' size='0'/></uniqueProp><array/></propertyDefn>" +
        $"<propertyDefn id='{(int)A.blockPositionList}' type='listof' c='1'><uniqueProp><listofProp type='struct'><uniqueProp><structProp>" +
        "<structElementProp name='x' type='unsignedShort'/><structElementProp name='y' type='unsignedShort'/><structElementProp name='category' type='unsignedShort'/>" +
        "</structProp></uniqueProp></listofProp></uniqueProp><listof/></propertyDefn>" + $"</propertyDefns><viewDefns/><commandDefns/></objectClass>" +
        $"<objectClass id='972' classVersion='1.0'><propertyDefns>{Common}</propertyDefns><viewDefns/><commandDefns/></objectClass>" +
        $"<objectClass id='627' classVersion='1.0'><propertyDefns>{Common}{Prop(A.ModelName, "string", "")}</propertyDefns><viewDefns/><commandDefns/></objectClass>" +
        $"<objectClass id='628' classVersion='1.0' bacnetClassid='0'><propertyDefns>{Common}{Prop(A.PresentValue, "float", "0")}{Array(A.HardwareReference, "attrref")}</propertyDefns><viewDefns/><commandDefns/></objectClass>" +
        // Logic block 535, sensor primitive 556 and its output port class 527.
        $"<objectClass id='535' classVersion='1.0'><propertyDefns>{Common}</propertyDefns><viewDefns/><commandDefns/></objectClass>" +
        $"<objectClass id='556' classVersion='1.0' superClassid='535'><propertyDefns>{Common}{Prop(A.ParentAlias, "string", "")}{Array(A.Signals, "unsignedShort")}{Array(A.exposedPorts, "enum")}" +
        $"{Array(A.HardwareReference, "attrref")}{Array(A.SourceMaxValues, "unsignedShort")}" +
        $"<propertyDefn id='{(int)A.outputs}' type='unsignedShort' k='1'><unsignedShort>0</unsignedShort></propertyDefn><propertyDefn id='{(int)A.PropertyList}' type='unsignedShort' k='1'><unsignedShort>0</unsignedShort></propertyDefn></propertyDefns><viewDefns/><commandDefns/></objectClass>" +
        $"<objectClass id='527' classVersion='1.0'><propertyDefns>{Common}{Prop(A.attribute, "enum", "0")}</propertyDefns><viewDefns/><commandDefns/></objectClass>" +
        "</objectClasses>";

    /// <summary>
    /// oid is class:instance. For "627:4", objectid is 4 and property 75 is a BACoid with id 627
    /// and value 4. FullyReferenced repeats the reference.
    /// </summary>
    static string Obj(string reference, int classId, string oid, string extra = "") =>
        $"<object ref='{reference}' classid='{classId}' objectid='{oid.Split(':')[1]}'>" +
        $"<property id='75'><data><BACoid id='{oid.Split(':')[0]}'>{oid.Split(':')[1]}</BACoid></data></property>" +
        $"<property id='{(int)A.FullyReferenced}'><data><string>{reference}</string></data></property>{extra}</object>";

    /// <summary>
    /// One property value in the data form CAF objects use.
    /// </summary>
    static string Value(A id, string type, string value) => $"<property id='{(int)id}'><data><{type}>{value}</{type}></data></property>";

    /// <summary>
    /// Built once from the defaults. Tests cut and replace exact substrings of it, so changes to
    /// Caf's text can break them.
    /// </summary>
    public static readonly string CafXml = Caf(Version, Standard);

    /// <summary>
    /// AcsVersion takes the version argument while DmcsVersion stays Family, so Caf("64", …) opens
    /// with Device.Version 64, as the upgrade test checks.
    /// </summary>
    public static string Caf(string version, string standard) =>
        $"<objects xmlns='{Core}'>" +
        Obj("8-1", 8, "8:1", Value(A.ModelName, "string", "FEC2611") + Value(A.AcsVersion, "unsignedByte", version) + Value(A.DmcsVersion, "unsignedByte", Family) + Value(A.Name, "string", "AHU-1")) +
        Obj("8-1/575_1", 575, "575:1", Value(A.StandardsVersion, "string", standard) + Value(A.Name, "string", "Sequence")) +
        Obj("8-1/972_2", 972, "972:2") +
        Obj("8-1/972_2.627_4", 627, "627:4", Value(A.ModelName, "string", "NS8000") + Value(A.Name, "string", "Room sensor")) +
        Obj("8-1/972_2.627_4.628_1", 628, "628:1", Value(A.Name, "string", "Zone temperature")) +
        "</objects>";

    /// <summary>
    /// Root controller with port type 1, versions 10 and 65, and class 8 when root. Its bus 1 has
    /// class 972 and instance 2, matching the 8-1/972_2 object in the CAF.
    /// </summary>
    const string RootModel =
        "<DeviceInfo><Device><ModelName>FEC2611</ModelName><PortType set='1'>1</PortType><ACSVersion>10</ACSVersion><DMCSVersion>65</DMCSVersion>" +
        "<ClassWhenRoot set='1'>8</ClassWhenRoot><CanBeRootDevice>true</CanBeRootDevice><CanBeParentDevice>true</CanBeParentDevice></Device>" +
        "<Bus><Number>1</Number><Type set='1'>1</Type><Class set='1'>972</Class><Instance>2</Instance></Bus></DeviceInfo>";

    /// <summary>
    /// Child sensor with the same port type value 1 and class 627 when child. It can only be a
    /// child.
    /// </summary>
    const string ChildModel =
        "<DeviceInfo><Device><ModelName>NS8000</ModelName><DeviceType set='1'>0</DeviceType><PortType set='1'>1</PortType><ClassWhenChild set='1'>627</ClassWhenChild><CanBeChildDevice>true</CanBeChildDevice></Device></DeviceInfo>";

    // Common and release packages for the given versions (device version, standards version).
    public PackageManager Load(string classCache = null, string defaultCaf = null, string validationsDll = null, params (string version, string standard)[] versions)
    {
        // With no versions given there is one pass, using Version and Standard. Only the pass for
        // Version gets the custom defaultCaf, so other versions keep their generated default.
        foreach (var (version, standard) in versions.Length == 0 ? new[] { (Version, Standard) } : versions)
            WriteVersion(version, standard, classCache, version == Version ? defaultCaf : null, validationsDll);

        var manager = new PackageManager();
        // Certificates are loaded before the packages they sign.
        manager.LoadCertificatesFromDirectory(Path.Combine(root, "Certificates"));
        manager.LoadPackagesFromDirectory(Path.Combine(root, "Packages"));
        return manager;
    }

    /// <summary>
    /// Writes four bundles for one version. The common and release names carry the version, while
    /// the two device bundles are overwritten on each pass with the same Version.
    /// </summary>
    void WriteVersion(string version, string standard, string classCache, string defaultCaf, string validationsDll)
    {
        // Identifier text; release bundles also carry standard-version. DeviceFamily is read when
        // each bundle is written, so setting it affects only the bundles written afterwards.
        string ident(string type, bool release) =>
            $"*domain=control\n*type={type}\n*device-family={DeviceFamily}\n*device-version={version}" + (release ? $"\n*standard-version={standard}" : "");
        // The translations plugin's assembly is copied into the bundle and named by file name in
        // .plugins.
        var translationsDll = typeof(SolreTra.Tools.Garvevex.Plugins.Translations.Implementations.TranslationsPlugin).Assembly.Location;

        // Set 815 holds Room or Raum per locale, sets 2540 and 684 list the locales and their
        // display names, and setsizes declares a size of 3 for set 815.
        var common = BundleWriter.Directory("",
            File(".identifier", ident("device-common", false)), File(".timestamp", "637000000000000000"), File(".version", "3.0"),
            BundleWriter.Directory("classcache", File(".feature", "classcache"), File("classCache.xml", classCache ?? ClassCache)),
            BundleWriter.Directory("translations", File(".feature", "translations"),
                File(".plugins", Path.GetFileName(translationsDll)),
                new WritableFileEntry(Path.GetFileName(translationsDll), translationsDll),
                File("setsizes.properties", "ID815=3"),
                BundleWriter.Directory("en_US", File("8", "800.815=x\n800.2540=x\n800.684=x\n815.1=Room"),
                    File("2", "2540.7=en_US\n2540.13=de_DE"), File("6", "684.7=English\n684.13=Deutsch")),
                BundleWriter.Directory("de_DE", File("8", "800.815=x\n800.2540=x\n800.684=x\n815.1=Raum"),
                    File("2", "2540.7=en_US\n2540.13=de_DE"), File("6", "684.7=Englisch\n684.13=Deutsch"))));
        // Added only when a DLL path is given; the DLL is copied in and named in .plugins.
        if (validationsDll != null)
            common.Add(BundleWriter.Directory("validations", File(".feature", "validations"),
                File(".plugins", Path.GetFileName(validationsDll)), new WritableFileEntry(Path.GetFileName(validationsDll), validationsDll)));

        // The signals give class 628 one signal, with 527 as its sensor port class. The default
        // application is the custom text or a CAF generated for this version and standard.
        var release = BundleWriter.Directory("",
            File(".identifier", ident("release", true)), File(".timestamp", "637000000000000000"), File(".version", "3.0"),
            BundleWriter.Directory("signals", File(".feature", "signals"), File("signals.xml", "<signals><class id='628' sensorPortClass='527'><signal id='1' type='0' coupling='false'/></class></signals>")),
            BundleWriter.Directory("default", File(".feature", "default-application"), File("default.caf.xml", defaultCaf ?? Caf(version, standard))));

        // Device packages: the controller (root, with its sensor/actuator bus) and a sensor that can be its child.
        foreach (var (model, info) in new[] { ("FEC2611", RootModel), ("NS8000", ChildModel) })
            System.IO.File.WriteAllBytes(Path.Combine(root, "Packages", model + ".bundle"), Write(BundleWriter.Directory("",
                File(".identifier", $"*domain=control\n*type=device\n*device-type=FEC\n*model={model}\n*device-family={DeviceFamily}\n*device-version={Version}"),
                File(".timestamp", "637000000000000000"), File(".version", "3.0"),
                BundleWriter.Directory("info", File(".feature", "device-info"), File("info.xml", info))), CompressionMethod.Deflate, signer));
        // Load reads the Packages folder only after every requested version has been written.
        System.IO.File.WriteAllBytes(Path.Combine(root, "Packages", $"common-{version}.bundle"), Write(common, CompressionMethod.Deflate, signer));
        System.IO.File.WriteAllBytes(Path.Combine(root, "Packages", $"release-{version}.bundle"), Write(release, CompressionMethod.Deflate, signer));
    }
}
