/*
 * Round-trips every data type value through its XML form and its text form, then checks that the
 * parsed value equals the original. It also checks that text outside a type's range is refused and
 * that the text visitor writes nested values. Values builds a new array on each call, with
 * boundary cases for the types: the largest accepted class id and instance number, dates and times
 * with unspecified fields, a string containing '<', an empty list and nested structs.
 */
using System;
using System.Linq;
using SolreTra.Tools.Garvevex.DataTypes;
using SolreTra.Tools.Garvevex.DataTypes.Serializers;
using Xunit;
using Array = SolreTra.Tools.Garvevex.DataTypes.Array;
using Boolean = SolreTra.Tools.Garvevex.DataTypes.Boolean;
using DayOfWeek = SolreTra.Tools.Garvevex.DataTypes.DayOfWeek;
using Double = SolreTra.Tools.Garvevex.DataTypes.Double;
using String = SolreTra.Tools.Garvevex.DataTypes.String;

namespace SolreTra.Tools.Garvevex.DataTypes.Serializers.Tests
{
    public class SerializerTests
    {
        /// <summary>
        /// 4194303 is 2^22 − 1, the largest instance number accepted; 4194304 is refused below.
        /// </summary>
        static readonly BACoid Device = new BACoid(ClassId.Device, 4194303);
        /// <summary>
        /// 1023 is the largest class id accepted; 1024 is refused below.
        /// </summary>
        static readonly BACoid Point = new BACoid((ClassId)1023, 17);
        static readonly OctetString Address = new OctetString(new byte[] { 0x0A, 0xFF });

        static IDataTypeValue[] Values() => new IDataTypeValue[]
        {
            Point,
            new BitString((EnumSetId)7, new[] { true, false, true }),
            Boolean.True,
            new Date(2024, Month.March, Day.Day5, DayOfWeek.Tuesday),
            new Date(null, Month.Any, Day.Last, DayOfWeek.Any),
            new Double(1.5e300),
            new EnumMember(EnumSetId.JalberioSystemStatus, 3),
            new EnumMember(9),
            new Float(0.1f),
            new Long(-5),
            Null.Instance,
            Address,
            new OId(12),
            new Short(-3),
            new String("a<b"),
            new Time(23, 59, null, 99),
            new UnsignedByte(255),
            new UnsignedLong(uint.MaxValue),
            new UnsignedShort(65535),
            new ObjectReference(Device, Point, Address, new OctetString(new byte[] { 1 }), "Site:A/B"),
            new AttributeReference(new ObjectReference(Point), 85),
            new Array(DataType.Short, new IDataTypeValue[] { new Short(1), Null.Instance }),
            new List(new IDataTypeValue[] { Point, new String("x"), List.Empty }),
            new ListOf(DataType.UnsignedByte, new IDataTypeValue[] { new UnsignedByte(1) }),
            new Struct(new IDataTypeValue[] { Boolean.False, new Struct(1) }),
        };

        [Fact]
        public void EachTypeReadsBackWhatItsXmlWrote()
        {
            foreach (var value in Values())
            {
                // AsXml must put each element in the core namespace, and ToDataTypeValue picks the
                // type from the element, so equality here compares values rather than instances.
                var xml = value.AsXml();
                Assert.Equal("http://solretra.com/GarvevexIII/2002/3/Core", xml.Name.NamespaceName);
                Assert.Equal(value, xml.ToDataTypeValue());
            }
        }

        [Fact]
        public void EachTypeReadsBackWhatItsTextWrote()
        {
            Assert.Equal(Point, Point.AsString().ToBACoid());
            var bits = new BitString((EnumSetId)7, new[] { false, true });
            // The set id, a colon, then one digit per bit in order: false gives 0 and true gives
            // 1.
            Assert.Equal("7:01", bits.AsString());
            Assert.Equal(bits, bits.AsString().ToBitString());
            Assert.Equal(Boolean.True, Boolean.True.AsString().ToBoolean());
            var date = new Date(null, Month.Even, Day.Day31, DayOfWeek.Any);
            // A null year and an Any day of week are written as "*", Month.Even as 14 and Day31 as
            // 31.
            Assert.Equal("*.14.31.*", date.AsString());
            Assert.Equal(date, date.AsString().ToDate());
            Assert.Equal(new Double(0.1), new Double(0.1).AsString().ToDouble());
            var member = new EnumMember(EnumSetId.JalberioSystemStatus, 3);
            // The set id of JalberioSystemStatus (25), a colon, then member value 3.
            Assert.Equal("25:3", member.AsString());
            Assert.Equal(member, member.AsString().ToEnumMember());
            Assert.Equal(new Float(0.1f), new Float(0.1f).AsString().ToFloat());
            Assert.Equal(new Long(int.MinValue), new Long(int.MinValue).AsString().ToLong());
            Assert.Equal(Address, Address.AsString().ToOctetString());
            Assert.Equal(new OId(7), new OId(7).AsString().ToOId());
            Assert.Equal(new Short(-3), new Short(-3).AsString().ToShort());
            var time = new Time(0, null, 59, 5);
            // The null minute is written as "*" between the hour 0 and the second 59.
            Assert.Equal("0.*.59.5", time.AsString());
            Assert.Equal(time, time.AsString().ToTime());
            Assert.Equal(new UnsignedByte(200), new UnsignedByte(200).AsString().ToUnsignedByte());
            Assert.Equal(new UnsignedLong(7), new UnsignedLong(7).AsString().ToUnsignedLong());
            Assert.Equal(new UnsignedShort(7), new UnsignedShort(7).AsString().ToUnsignedShort());
            // Text that doesn't parse falls back to the default passed in.
            Assert.Equal(Boolean.True, "nonsense".ToBoolean(true));
        }

        [Fact]
        public void ValuesOutOfRangeAreRefused()
        {
            Assert.Throws<FormatException>(() => "1024:1".ToBACoid());
            Assert.Throws<FormatException>(() => "8:4194304".ToBACoid());
            // The Try form reports a negative instance number with false instead of throwing.
            Assert.False("8:-1".TryToBACoid(out _));
            Assert.Throws<FormatException>(() => "1899.1.1.1".ToDate());
            Assert.Throws<FormatException>(() => "012".ToBitString());
            Assert.Throws<FormatException>(() => "ABC".ToOctetString());
            Assert.Throws<FormatException>(() => "256".ToUnsignedByte());
            Assert.Throws<ArgumentOutOfRangeException>(() => "24.0.0.0".ToTime());
            // An array whose elements differ in type (short, then string) is refused while
            // reading.
            Assert.Throws<FormatException>(() => System.Xml.Linq.XElement.Parse("<array><short>1</short><string>a</string></array>").ToArray());
        }

        [Fact]
        public void TheTextVisitorWritesNestedValues()
        {
            var serializer = new DefaultDataTypeTextSerializer();
            // Struct and List are each written in brackets with elements separated by ", ". Null
            // writes nothing, which leaves the last field empty after its separator.
            new Struct(new IDataTypeValue[] { Point, new List(new IDataTypeValue[] { new Short(1), new String("ab") }), Null.Instance }).Accept(serializer);
            Assert.Equal("[1023:17, [1, ab], ]", serializer.Build());
        }
    }
}
