/*
 * Round-trips a CAF document through the MOI archive format. The class cache and the CAF XML from
 * Packages are patched so that a class 127 object carries property 3894. The CAF is written to
 * MOI, and the MOI bytes are read back into a CAF. The test expects 3894's value on the control
 * sequence object, and no class 127 object among the restored device's children.
 */
using System.IO;
using System.Linq;
using System.Text;
using Microsoft.Extensions.Logging.Abstractions;
using SolreTra.Tools.Garvevex.Applications.Controllers;
using SolreTra.Tools.Garvevex.Constants;
using Xunit;
using static SolreTra.Tools.Garvevex.LoadingConversions.LoadingConversions;

public class LoadingConversionsTests
{
    // The archive's catch-all storage object (class 127) carries the control sequence's packed property 3894.
    static readonly string ClassCache = Packages.ClassCache.Replace("</objectClasses>",
        "<objectClass id='127' classVersion='1.0'><propertyDefns><propertyDefn id='3894' type='string' c='1'><string></string></propertyDefn>" +
        "<propertyDefn id='75' type='BACoid' c='1'><BACoid id='0'>0</BACoid></propertyDefn><propertyDefn id='" + (int)AttributeSet.FullyReferenced + "' type='string' c='1'><uniqueProp><stringProp/></uniqueProp><string></string></propertyDefn>" +
        "</propertyDefns><viewDefns/><commandDefns/></objectClass></objectClasses>")
        .Replace("<objectClass id='575' classVersion='1.0' superClassid='398'><propertyDefns>", "<objectClass id='575' classVersion='1.0' superClassid='398'><propertyDefns><propertyDefn id='3894' type='string' c='1'><string></string></propertyDefn>");

    /// <summary>
    /// Adds object 127_1 just before the closing objects tag. It carries its BACoid, its fully
    /// referenced name and property 3894 holding "packed".
    /// </summary>
    static readonly string CafXml = Packages.CafXml.Replace("</objects>",
        "<object ref='8-1/127_1' classid='127' objectid='1'><property id='75'><data><BACoid id='127'>1</BACoid></data></property>" +
        "<property id='" + (int)AttributeSet.FullyReferenced + "'><data><string>8-1/127_1</string></data></property>" +
        "<property id='3894'><data><string>packed</string></data></property></object></objects>");

    [Fact]
    public void ConvertsACafToMoiAndTheArchiveBackToACaf()
    {
        using (var packages = new Packages())
        {
            // The patched class cache is loaded first, so classes 127 and 575 already define
            // property 3894 when the CAF is parsed.
            var pm = packages.Load(classCache: ClassCache);
            var caf = new Caf(new MemoryStream(Encoding.UTF8.GetBytes(CafXml)), pm);

            var moi = new MemoryStream();
            // The test passes false as the third argument and only requires that some MOI bytes
            // are written.
            CafToMoi(caf, moi, false);
            Assert.True(moi.Length > 0);

            // The archive is read from a fresh stream over the MOI bytes, reusing the original
            // class data, with null as the first argument.
            var restored = MoiToCaf(null, new MemoryStream(moi.ToArray()), caf.ClassData, pm, NullLoggerFactory.Instance);

            // Single requires exactly one control sequence child, and the packed value must have
            // landed on it.
            var sequence = restored.Device.Object.Children.Single(o => o.ClassId == ClassSet.ControlSequence);
            Assert.Equal("packed", sequence.Properties[(AttributeSet)3894].AsString().Value);
            Assert.DoesNotContain(restored.Device.Object.Children, o => (int)o.ClassId == 127);
            // The single class 628 descendant must keep its Name, "Zone temperature", through the
            // round trip.
            Assert.Equal("Zone temperature", restored.Device.Object.Descendants.Single(o => (int)o.ClassId == 628).Properties[AttributeSet.Name].AsString().Value);
        }
    }
}
