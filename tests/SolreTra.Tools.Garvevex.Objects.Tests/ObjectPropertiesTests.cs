/*
 * Tests the typed property handlers of a Garvevex object built from a small inline class schema.
 * LoadProperties parses the schema, creates a State with an optional translation source, reads an
 * object element of the chosen class and wraps it in a GarvevexObject. Changes made through
 * handlers land on the element and are recorded in the state's undo and redo history. The tests
 * cover stored values and class defaults, writing back as XML, clearing nullable and string
 * values, and pruning a value equal to its default. They also cover range validation, enum sets
 * absent from the translations, and refusal of wrongly typed values.
 */
using System;
using System.Linq;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.Objects.Global;
using SolreTra.Tools.Translations;
using SolreTra.Tools.Useful.Xml;
using Xunit;
using ClassData = SolreTra.Tools.Garvevex.Classes.Classes;
using GarvevexObject = SolreTra.Tools.Garvevex.Objects.Object;
using ObjectElement = SolreTra.Tools.Garvevex.Objects.Elements.Object;

namespace SolreTra.Tools.Garvevex.Objects.Tests
{
    public class ObjectPropertiesTests
    {
        /// <summary>
        /// Both the schema and every object element built below are declared in this namespace.
        /// </summary>
        private const string Core = "http://solretra.com/GarvevexIII/2002/3/Core";

        /// <summary>
        /// Class 101 inherits properties 77, 78 and 79 from class 100 and adds 85 with default 5.
        /// Class 102 stands alone with two unsigned shorts and two enums in set 65535. Properties
        /// 78, 79 and 81 carry n='1' and are read through nullable handlers below. The range on 79
        /// sets zeroAllowed='0'.
        /// </summary>
        private static readonly string ClassXml =
            "<objectClasses xmlns='" + Core + "'>" +
            "<objectClass id='100'><propertyDefns>" +
            "<propertyDefn id='77' type='string' c='1'><string>none</string></propertyDefn>" +
            "<propertyDefn id='78' type='float' c='1' n='1'><float>1.5</float></propertyDefn>" +
            "<propertyDefn id='79' type='float' c='1' n='1'><uniqueProp><numericProp><range zeroAllowed='0'/></numericProp></uniqueProp><float>2.5</float></propertyDefn>" +
            "</propertyDefns></objectClass>" +
            "<objectClass id='101' superClassid='100'><propertyDefns>" +
            "<propertyDefn id='85' type='numeric' c='1'><unsignedShort>5</unsignedShort></propertyDefn>" +
            "</propertyDefns></objectClass>" +
            "<objectClass id='102'><propertyDefns>" +
            "<propertyDefn id='74' type='unsignedShort' c='1'><unsignedShort>3</unsignedShort></propertyDefn>" +
            "<propertyDefn id='60077' type='unsignedShort' c='1'><unsignedShort>3</unsignedShort></propertyDefn>" +
            "<propertyDefn id='80' type='enum' c='1'><uniqueProp category='36'><enumProp set='65535'/></uniqueProp><enum>0</enum></propertyDefn>" +
            "<propertyDefn id='81' type='enum' c='1' n='1'><uniqueProp category='36'><enumProp set='65535'/></uniqueProp><enum>0</enum></propertyDefn>" +
            "</propertyDefns></objectClass>" +
            "</objectClasses>";

        /// <summary>
        /// Loads a class 101 object whose only stored property is 85, holding the given value
        /// element. Every other property comes from class defaults.
        /// </summary>
        private static (GarvevexObject obj, State state) Load(string valueElement)
        {
            return LoadProperties("<property id='85'><data>" + valueElement + "</data></property>");
        }

        /// <summary>
        /// Each call parses the schema anew, so objects from different calls share no classes,
        /// state or undo history.
        /// </summary>
        private static (GarvevexObject obj, State state) LoadProperties(string properties, int classId = 101, ITranslationSource translation = null)
        {
            var classes = new ClassData(new System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(ClassXml)));
            var state = new State(classes, translation);
            var node = XmlProcessor.Read(
                "<object xmlns='" + Core + "' classid='" + classId + "'>" + properties + "</object>");
            // The factory builds the element with a null parent from the parsed node. The
            // GarvevexObject then pairs it with the class looked up by id.
            var element = state.ObjectFactory.Create<ObjectElement>(null, node, state);
            return (new GarvevexObject(classes[(ClassSet)classId], element, state), state);
        }

        /// <summary>
        /// Recognizes no set at all: Contains is always false and GetSet throws
        /// KeyNotFoundException.
        /// </summary>
        private class NoTranslations : ITranslationSource
        {
            public TranslationSet GetSet(int setId) => throw new System.Collections.Generic.KeyNotFoundException("No set " + setId);
            public bool Contains(int setId) => false;
        }

        [Fact]
        public void PropertiesAreReadAndSetThroughTheElementsWithUndoAndRedo()
        {
            var (obj, state) = Load("<unsignedShort>7</unsignedShort>");
            var count = obj.Properties[(AttributeSet)85].AsUnsignedShort();

            Assert.Equal((ushort)7, count.Value);
            Assert.Equal("none", obj.Properties[(AttributeSet)77].AsString().Value);

            count.Value = 9;
            // The new value goes straight into the stored element, whose text content becomes "9".
            Assert.Equal("9", ((Elements.UnsignedShort)obj.Element[85]).Content);

            // Undo restores 7 and Redo reapplies 9, both read through the same handler, so the
            // handler reflects the element's live state.
            state.UndoRedo.Undo();
            Assert.Equal((ushort)7, count.Value);
            state.UndoRedo.Redo();
            Assert.Equal((ushort)9, count.Value);
        }

        [Fact]
        public void TheObjectIsWrittenBackAsXmlWithItsValues()
        {
            var (obj, _) = Load("<unsignedShort>7</unsignedShort>");
            obj.Properties[(AttributeSet)77].AsString().Value = "pump";

            var stream = new System.IO.MemoryStream();
            XmlProcessor.Write(obj.GetElement().ToNode(), stream, Useful.Xml.DomConstants.NamespacePrefixes.Reverse);
            var written = XmlProcessor.Read(System.Text.Encoding.UTF8.GetString(stream.ToArray()));

            var values = written.Content.Select(p => p.Content.Single().Content.Single()).ToList();
            // Exactly two values are written: 85 and the changed 77, each property holding one
            // data element with one value. Joined as name:text and sorted descending,
            // "unsignedShort:7" precedes "string:pump" because 'u' sorts after 's'.
            Assert.Equal(new[] { "unsignedShort:7", "string:pump" }, values.Select(v => v.Name + ":" + v.Content.Text).OrderByDescending(v => v));
        }

        [Fact]
        public void ANullablePropertyTakesItsDefaultFromTheClassData()
        {
            var (obj, state) = Load("<unsignedShort>7</unsignedShort>");
            // Property 78 is not stored, so it reads as the class default of 1.5.
            var level = obj.Properties[(AttributeSet)78].AsNullableFloat();

            Assert.Equal(1.5f, level.Value);
            // Null is kept as null rather than replaced by the default, and undo brings 1.5 back.
            level.Value = null;
            Assert.Null(level.Value);
            state.UndoRedo.Undo();
            Assert.Equal(1.5f, level.Value);
        }

        [Fact]
        public void AStoredPropertyWithEmptyDataReadsItsDefault()
        {
            // Empty data elements fall back to the class defaults: 1.5 for 78 and "none" for 77.
            var (obj, _) = LoadProperties("<property id='78'><data/></property><property id='77'><data/></property>");

            Assert.Equal(1.5f, obj.Properties[(AttributeSet)78].AsNullableFloat().Value);
            Assert.Equal("none", obj.Properties[(AttributeSet)77].AsString().Value);
        }

        [Fact]
        public void AStringPropertyCanBeClearedToNull()
        {
            var (obj, state) = Load("<unsignedShort>7</unsignedShort>");
            var name = obj.Properties[(AttributeSet)77].AsString();

            // A string set to null reads back as an empty string, not as null or as the default.
            // Undo restores "none".
            name.Value = null;
            Assert.Equal("", name.Value);
            state.UndoRedo.Undo();
            Assert.Equal("none", name.Value);
        }

        [Fact]
        public void AnEmptyNullableValueIsNotAForbiddenZero()
        {
            var (obj, _) = Load("<unsignedShort>7</unsignedShort>");
            var level = obj.Properties[(AttributeSet)79].AsNullableFloat();

            // Null gives no validation messages, while 0 gives exactly one because 79's range
            // disallows zero.
            level.Value = null;
            Assert.Empty(level.Validate());
            level.Value = 0;
            Assert.Single(level.Validate());
        }

        [Fact]
        public void SettingTheDefaultPrunesTheElementAndUndoBringsItBack()
        {
            var (obj, state) = Load("<unsignedShort>7</unsignedShort>");
            var count = obj.Properties[(AttributeSet)85].AsUnsignedShort();

            // The value 5 equals class 101's default for 85, so the stored element for 85 is
            // removed instead of holding 5. Undo re-adds it with 7.
            count.Value = 5;
            Assert.False(obj.Element.Contains(85));

            state.UndoRedo.Undo();
            Assert.True(obj.Element.Contains(85));
            Assert.Equal((ushort)7, count.Value);
        }

        [Fact]
        public void AValueOfTheWrongTypeIsRefused()
        {
            var (obj, _) = Load("<unsignedShort>7</unsignedShort>");
            var handler = obj.Properties[(AttributeSet)85];

            // Assigning a string through the unsigned-short handler throws some exception, and the
            // stored 7 stays unchanged.
            Assert.ThrowsAny<Exception>(() => handler.Value = "nine");
            Assert.Equal((ushort)7, handler.Value);
        }

        [Fact]
        public void AStatesEnumOfTheOpenSetMissingFromTheTranslationsValidatesWithoutFailure()
        {
            // Class 102 is loaded with a translation source that knows no sets, and properties 80
            // and 81 both hold 1 in set 65535.
            var (obj, _) = LoadProperties("<property id='80'><data><enum>1</enum></data></property><property id='81'><data><enum>1</enum></data></property>", 102, new NoTranslations());

            Assert.Empty(obj.Properties[(AttributeSet)80].AsEnum().Validate());
            Assert.Empty(obj.Properties[(AttributeSet)81].AsNullableEnum().Validate());
        }

        [Fact]
        public void AStoredElementOfTheWrongTypeIsRefused()
        {
            var (obj, _) = Load("<string>seven</string>");

            // A string element stored under 85 loads without error. InvalidOperationException
            // comes only when the value is read as an unsigned short.
            Assert.Throws<InvalidOperationException>(() => obj.Properties[(AttributeSet)85].AsUnsignedShort().Value);
        }
    }
}
