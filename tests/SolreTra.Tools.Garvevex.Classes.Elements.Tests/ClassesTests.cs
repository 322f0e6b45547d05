/*
 * Loads a small class-definition document from an in-memory UTF-8 stream into Classes and checks
 * lookups against it. A property defined on class 100 is found through subclass 101, its bit
 * dictionary and default value are read and written back, and ancestry queries run over the two
 * sibling subclasses. Each test parses its own Classes from the text, and one test edits the text
 * before parsing, so no parsed state is shared between tests.
 */
using System.IO;
using System.Linq;
using System.Text;
using SolreTra.Tools.Garvevex.Classes.Elements;
using SolreTra.Tools.Garvevex.Constants;
using Xunit;

namespace SolreTra.Tools.Garvevex.Classes.Tests
{
    public class ClassesTests
    {
        /// <summary>
        /// The document has one base class 100 with a single bits property 90, whose dictionary set
        /// 5 holds two entries. It also has two subclasses, 101 and 102, that name 100 as
        /// superclass and define no properties of their own. Every assertion below relies on this
        /// shape.
        /// </summary>
        private const string ClassXml =
            "<objectClasses xmlns='http://solretra.com/GarvevexIII/2002/3/Core'>" +
            "<objectClass id='100'><propertyDefns>" +
            "<propertyDefn id='90' type='bits' c='1'><uniqueProp><bitsProp size='2'>" +
            "<dictionary set='5'><t id='0'>off</t><t id='1'>on</t></dictionary></bitsProp></uniqueProp></propertyDefn>" +
            "</propertyDefns></objectClass>" +
            "<objectClass id='101' superClassid='100'><propertyDefns/></objectClass>" +
            "<objectClass id='102' superClassid='100'><propertyDefns/></objectClass>" +
            "</objectClasses>";

        /// <summary>
        /// A new stream and a new Classes on each call, so tests stay independent.
        /// </summary>
        private static Classes Load() => new Classes(new MemoryStream(Encoding.UTF8.GetBytes(ClassXml)));

        [Fact]
        public void APropertyIsFoundThroughTheSuperclassWithItsBitDictionary()
        {
            // Class 101 defines no property 90 itself, so a non-null result shows that GetProperty
            // walked up to superclass 100.
            var property = Load().GetProperty((ClassSet)101, (AttributeSet)90);

            var bits = Assert.IsType<BitsProperty>(property.UniqueProperty.Property);
            Assert.Equal((EnumSet)5, bits.Dictionary.Set);
            Assert.Equal(new[] { "off", "on" }, bits.Dictionary.Entries.Select(t => t.Content));
            // ToNode rebuilds a node tree whose first child is the dictionary; its children are
            // the two t entries, in document order.
            Assert.Equal(new[] { "t", "t" }, bits.ToNode().Content.First().Content.Select(n => n.Name));
        }

        [Fact]
        public void ABitsDefaultValueGivesItsSetBackAndWritesItAsANumber()
        {
            // Inserts a default-value element (set 5, content 01) right after the uniqueProp
            // element before the text is parsed.
            var xml = ClassXml.Replace("</bitsProp></uniqueProp>", "</bitsProp></uniqueProp><bits set='5'>01</bits>");
            var property = new Classes(new MemoryStream(Encoding.UTF8.GetBytes(xml))).GetProperty((ClassSet)100, (AttributeSet)90);

            var bits = Assert.IsType<Bits>(property.DefaultValue);
            Assert.Equal((EnumSet)5, bits.Set);
            // Set is writable, and ToNode writes it back as the plain number "6" in the set
            // attribute.
            bits.Set = (EnumSet)6;
            Assert.Equal("6", bits.ToNode().Attributes["set"]);
        }

        [Fact]
        public void SiblingClassesMeetAtTheirCommonAncestor()
        {
            var classes = Load();

            Assert.Equal((ClassSet)100, classes.GetCommonAncestor((ClassSet)101, (ClassSet)102));
            // When one argument is itself the ancestor of the other, that argument is the result.
            Assert.Equal((ClassSet)100, classes.GetCommonAncestor((ClassSet)101, (ClassSet)100));
            Assert.True(classes.InheritsFrom((ClassSet)102, (ClassSet)100));
            // An unknown property id yields null rather than an exception.
            Assert.Null(classes.GetProperty((ClassSet)100, (AttributeSet)91));
        }
    }
}
