/*
 * Tests Caf against packages that Packages writes into a temp folder for each test. A CAF is
 * opened from XML text or from a zip entry, then walked through device, bus, child devices and
 * points. Tests also edit it with undo and redo, validate it, switch its locale, upgrade it and
 * save it, and most reopen the saved output. NamedDeviceChecks is shipped by packaging this test
 * assembly as a validations plugin, so Validate reports an error for a NetSensorDevice whose name
 * is empty.
 */
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Text;
using SolreTra.Tools.Garvevex.Applications.Controllers;
using Xunit;
using A = SolreTra.Tools.Garvevex.Constants.AttributeSet;

public class CafTests
{
    /// <summary>
    /// UTF-8 bytes of the XML in a fresh stream, the form the Caf stream constructor reads.
    /// </summary>
    static Stream Text(string xml) => new MemoryStream(Encoding.UTF8.GetBytes(xml));

    [Fact]
    public void OpensWalksAndSavesACafAsXmlAndAsZipAndOpensItAgain()
    {
        using (var packages = new Packages())
        {
            var pm = packages.Load();
            var caf = new Caf(Text(Packages.CafXml), pm);

            var device = caf.Device;
            Assert.Equal("AHU-1", device.Name);
            var child = device.SensorActuatorBus.Devices.Single();
            Assert.Equal(SolreTra.Tools.Garvevex.Constants.ClassSet.NetSensorDevice, child.Object.ClassId);
            Assert.Equal("Zone temperature", child.Points.Single().Name);

            var xml = new MemoryStream();
            // Save must report nothing, both for plain XML and for the zip form.
            Assert.Empty(caf.Save(xml, OutputFormat.Xml, false));
            var zip = new MemoryStream();
            Assert.Empty(caf.Save(zip, OutputFormat.Caf, false));

            var fromXml = new Caf(new MemoryStream(xml.ToArray()), pm);
            Caf fromZip;
            // The zip form holds exactly one entry, opened as CAF XML.
            using (var archive = new ZipArchive(new MemoryStream(zip.ToArray())))
                fromZip = new Caf(archive.Entries.Single().Open(), pm);

            foreach (var again in new[] { fromXml, fromZip })
                Assert.Equal("Zone temperature", again.Device.SensorActuatorBus.Devices.Single().Points.Single().Name);
        }
    }

    [Fact]
    public void CreatesTheDefaultCafAndAddsAChildDeviceAHardwarePointAndASensorWithUndoAndRedo()
    {
        using (var packages = new Packages())
        {
            // Cuts CafXml just before the child device object and closes the root again, leaving
            // the controller, sequence and bus with no child, so the bus starts empty.
            var empty = Packages.CafXml.Substring(0, Packages.CafXml.IndexOf("<object ref='8-1/972_2.627_4'")) + "</objects>";
            // Family 65, version 10 and standard 10.4 match what Load writes by default, so the
            // default application given here is found.
            var caf = new Caf(65, 10, "10.4", packages.Load(defaultCaf: empty));

            Assert.Equal("FEC2611", caf.Device.Model.ModelName);
            var bus = caf.Device.Buses.Single();
            Assert.Empty(bus.Devices);

            var child = bus.AddChildDevice(caf.DeviceModels.Single(m => m.ModelName == "NS8000"));
            // 628 is the point class in the class cache Packages writes; the new point's reference
            // is the child's reference followed by a dot.
            var point = caf.Objects.Add(child.Object, (SolreTra.Tools.Garvevex.Constants.ClassSet)628);
            Assert.StartsWith(child.Object.Reference + ".", point.Reference);
            Assert.Single(bus.Devices.Single().Points);

            // A sensor on the control sequence, with its hardware point on the controller.
            var sensor = caf.ControlSequences.Single().Blocks.AddSensor("Supply temperature", caf.Signals.Single());
            Assert.Same(sensor.Object, caf.ControlSequences.Single().Blocks.Sensors.Single().Object);
            Assert.Equal("Supply temperature", sensor.HardwarePoint.Description);
            Assert.Equal(caf.Device.Object, sensor.HardwarePoint.Device.Object);

            // The rename runs inside a transaction, so Undo and Redo treat it as one step. The
            // hardware point's name follows the sensor's and returns to empty on Undo.
            using (caf.UndoRedo.StartTransaction("Rename"))
                sensor.Name = "Zone temperature";
            Assert.Equal("Zone temperature", sensor.HardwarePoint.Name);
            caf.UndoRedo.Undo();
            Assert.Equal("", sensor.HardwarePoint.Name);
            caf.UndoRedo.Redo();
            Assert.Equal("Zone temperature", sensor.HardwarePoint.Name);
        }
    }

    [Fact]
    public void ADevicePackageWithoutAPortTypeLeavesTheOtherDeviceModelsLoadable()
    {
        using (var packages = new Packages())
        {
            // This device package's info has no PortType. Loading must still give FEC2611 and
            // NS8000 as the device models, while FX-DIS1710-0 is left out.
            packages.Add("FX-DIS1710-0", BundleWriter.Directory("",
                BundleWriter.File(".identifier", $"*domain=control\n*type=device\n*device-type=FEC\n*model=FX-DIS1710-0\n*device-family={Packages.Family}\n*device-version={Packages.Version}"),
                BundleWriter.File(".timestamp", "637000000000000000"), BundleWriter.File(".version", "3.0"),
                BundleWriter.Directory("info", BundleWriter.File(".feature", "device-info"),
                    BundleWriter.File("info.xml", "<DeviceInfo><Device><ModelName>FX-DIS1710-0</ModelName><CanBeDisplayDevice>true</CanBeDisplayDevice></Device></DeviceInfo>"))));
            var caf = new Caf(Text(Packages.CafXml), packages.Load());

            Assert.Equal(new[] { "FEC2611", "NS8000" }, caf.DeviceModels.Select(m => m.ModelName).OrderBy(n => n));
        }
    }

    [Fact]
    public void UpgradesAFamily65CafFromVersion64To68ThroughEachDefaultCaf()
    {
        using (var packages = new Packages())
        {
            // Common and release bundles for five device versions, each with its own standard. The
            // two device bundles are rewritten on every pass with the same content.
            var pm = packages.Load(versions: new[] { ("64", "10.4"), ("65", "10.5"), ("66", "10.6"), ("67", "10.7"), ("68", "10.8") });
            var caf = new Caf(Text(Packages.Caf("64", "10.4")), pm);

            // Upgrade returns a new Caf. The source keeps version 64, while the result has 68 and
            // standard 10.8 and still holds the child's point. Asking the result to go to 66
            // throws.
            var upgraded = caf.Upgrade(65, 68, "10.8", pm);

            Assert.Equal(68, upgraded.Device.Version);
            Assert.Equal("10.8", upgraded.StandardsVersion);
            Assert.Equal("Zone temperature", upgraded.Device.SensorActuatorBus.Devices.Single().Points.Single().Name);
            Assert.Equal(64, caf.Device.Version);
            Assert.ThrowsAny<System.Exception>(() => upgraded.Upgrade(65, 66, "10.6", pm));
        }
    }

    [Fact]
    public void ValidatesThroughThePackagesPluginAndSwitchesTheLocale()
    {
        using (var packages = new Packages())
        {
            // This test assembly becomes the validations plugin, so NamedDeviceChecks runs during
            // Validate.
            var pm = packages.Load(validationsDll: typeof(NamedDeviceChecks).Assembly.Location);
            var caf = new Caf(Text(Packages.CafXml), pm);
            Assert.Empty(caf.Validate());

            var child = caf.Device.SensorActuatorBus.Devices.Single();
            // Emptying the child device's name causes the single failure, whose source is that
            // child. Save without its third argument then returns a non-empty report.
            child.Object.Properties[SolreTra.Tools.Garvevex.Constants.AttributeSet.Name].AsString().Value = "";
            var failure = Assert.Single(caf.Validate());
            Assert.Equal(child.Object.Reference, ((SolreTra.Tools.Garvevex.Plugins.Validations.IValidatableObject)failure.SourceObject).Reference);
            Assert.NotEmpty(caf.Save(new MemoryStream(), OutputFormat.Xml));

            // Entry 1 of set 815 is Room in the en_US translations and Raum in de_DE. The locale
            // display names come from set 684 in the current locale.
            Assert.Equal("Room", caf.Translations.GetSet(815).Get(1));
            caf.Locale = SolreTra.Tools.Garvevex.Constants.LocaleSet.de_DE;
            Assert.Equal("Raum", caf.Translations.GetSet(815).Get(1));
            Assert.Equal(new[] { "Englisch", "Deutsch" }, caf.SupportedLocales.Select(l => l.DisplayString).OrderByDescending(n => n));
        }
    }

    [Fact]
    public void AChildDeviceAddedToTheBusIsFoundByItsModelOnceSavedAndOpenedAgain()
    {
        using (var packages = new Packages())
        {
            var pm = packages.Load();
            var caf = new Caf(Text(Packages.CafXml), pm);

            var child = caf.Device.SensorActuatorBus.AddChildDevice(caf.DeviceModels.Single(m => m.ModelName == "NS8000"));
            Assert.Equal("NS8000", child.Object.Properties[A.ModelName].AsString().Value);

            var xml = new MemoryStream();
            caf.Save(xml, OutputFormat.Xml, false);
            // Every child in the reopened CAF, the original and the added one, must resolve its
            // model as NS8000.
            Assert.All(new Caf(new MemoryStream(xml.ToArray()), pm).Device.SensorActuatorBus.Devices, d => Assert.Equal("NS8000", d.Model?.ModelName));
        }
    }

    [Fact]
    public void OpensACafOfDevice5AndMovesOnlyItsOwnReferencesNotThoseToDevice10()
    {
        using (var packages = new Packages())
        {
            // The controller's object id becomes 5 while its references stay 8-1/…. The point gets
            // two hardware references, one under 8-1 and one under 8-10.
            var xml = Packages.CafXml.Replace("objectid='1'><property id='75'><data><BACoid id='8'>1<", "objectid='5'><property id='75'><data><BACoid id='8'>5<")
                .Replace("<string>Zone temperature</string></data></property>", "<string>Zone temperature</string></data></property>" +
                    $"<property id='{(int)A.HardwareReference}'><data><array><attrref id='85'>8-1/972_2.627_4</attrref><attrref id='85'>8-10/628_1</attrref></array></data></property>");
            var caf = new Caf(Text(xml), packages.Load());

            var references = caf.Device.SensorActuatorBus.Devices.Single().Points.Single().Object.Properties[A.HardwareReference].AsArray().Items
                .Select(i => i.AsAttributeReference().Value.Reference.AsFullyQualifiedReference().Value);
            // On opening, the reference under the controller's old number is rewritten to 8-5, and
            // the one to device 10 is kept as it was.
            Assert.Equal(new[] { "8-5/972_2.627_4", "8-10/628_1" }, references);
        }
    }
}

// A validation plugin as a package carries it: the test DLL itself goes into the package's validations feature.
[SolreTra.Tools.Garvevex.Plugins.Validations.GarvevexClass(SolreTra.Tools.Garvevex.Constants.ClassSet.NetSensorDevice)]
public class NamedDeviceChecks : SolreTra.Tools.Garvevex.Plugins.Validations.IValidationPlugin
{
    /// <summary>
    /// Returns one Error failure, "unnamed", when the object's Name is empty, else an empty list.
    /// The class attribute names NetSensorDevice, the class of the tests' child device.
    /// </summary>
    public System.Collections.Generic.List<SolreTra.Tools.Validations.Failure> NameIsGiven(SolreTra.Tools.Garvevex.Plugins.Validations.IValidatableObject obj) =>
        obj.GetProperty(SolreTra.Tools.Garvevex.Constants.AttributeSet.Name).AsString().Value == ""
            ? new System.Collections.Generic.List<SolreTra.Tools.Validations.Failure> { new SolreTra.Tools.Validations.Failure("unnamed", SolreTra.Tools.Validations.Severity.Error, null, obj) }
            : new System.Collections.Generic.List<SolreTra.Tools.Validations.Failure>();
}
