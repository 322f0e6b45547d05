/*
 * Checks Convert between data types and CLR types, the range checks in constructors, how null
 * entries are stored in collections, and that collection operations return new collections instead
 * of changing the original.
 */
using System;
using System.Collections.Generic;
using SolreTra.Tools.Garvevex.DataTypes;
using Xunit;
using Array = SolreTra.Tools.Garvevex.DataTypes.Array;
using Convert = SolreTra.Tools.Garvevex.DataTypes.Convert;
using String = SolreTra.Tools.Garvevex.DataTypes.String;

namespace SolreTra.Tools.Garvevex.DataTypes.Tests
{
    public class DataTypeTests
    {
        [Fact]
        public void ConvertChangesBetweenTypesAndRefusesOverflow()
        {
            // An enum member of value 200 fits in a byte, so it converts.
            Assert.Equal(new UnsignedByte(200), Convert.ChangeType<UnsignedByte>(new EnumMember(200)));
            Assert.Equal(new Float(2.5f), Convert.ChangeType<Float>(new Double(2.5)));
            // A nonzero unsigned long converts to true.
            Assert.Equal(Boolean.True, Convert.ToBoolean((object)new UnsignedLong(3)));
            Assert.Equal(new List<BACoid> { new BACoid(ClassId.Device, 1) }, Convert.ChangeType<IList<BACoid>>(new List(new[] { new BACoid(ClassId.Device, 1) })));
            Assert.Equal(5, ((IDataTypeValue)new EnumMember(5)).ChangeType<int>());
            // 300 is above the byte maximum of 255, and 1e10 is beyond the range of short; both
            // throw OverflowException instead of truncating.
            Assert.Throws<OverflowException>(() => Convert.ChangeType<UnsignedByte>(new Short(300)));
            Assert.Throws<OverflowException>(() => Convert.ChangeType<Short>(new Double(1e10)));
        }

        [Fact]
        public void ValuesOutOfRangeAreRefused()
        {
            Assert.Throws<ArgumentOutOfRangeException>(() => new BACoid((ClassId)1024, 0));
            Assert.Throws<ArgumentOutOfRangeException>(() => new BACoid(ClassId.Device, 4194304));
            Assert.Throws<ArgumentOutOfRangeException>(() => new Time(null, 60, null, null));
            Assert.Throws<ArgumentOutOfRangeException>(() => new Date(1899, Month.Any, Day.Any, DayOfWeek.Any));
            // An array typed Short rejects a String element, and List rejects a plain int that is
            // no data type value.
            Assert.Throws<ArgumentException>(() => new Array(DataType.Short, new IDataTypeValue[] { new String("a") }));
            Assert.Throws<ArgumentException>(() => new List(new object[] { 5 }));
        }

        [Fact]
        public void ANullFirstValueIsStoredAsNull()
        {
            // A null entry compares equal to Null.Instance, even as the first element.
            Assert.Equal(new Array(new IDataTypeValue[] { Null.Instance, Null.Instance }), new Array(new IDataTypeValue[] { null, Null.Instance }));
            Assert.Equal(new ListOf(new IDataTypeValue[] { Null.Instance, Null.Instance }), new ListOf(new IDataTypeValue[] { null, Null.Instance }));
        }

        [Fact]
        public void ANullValueChangesIntoANullNullable()
        {
            // Null into a nullable target gives null, but into a non-nullable uint it throws
            // InvalidCastException.
            Assert.Null(Convert.ChangeType<uint?>(null));
            Assert.Throws<InvalidCastException>(() => Convert.ChangeType(null, typeof(uint)));
        }

        [Fact]
        public void CollectionsChangeIntoNewCollections()
        {
            var list = new List(new[] { new UnsignedLong(1) });
            // Add and Set each return a new list, so the original keeps its single element and the
            // appended null becomes Null.Instance.
            var longer = list.Add(null).Set(0, new String("a"));
            Assert.Single(list);
            Assert.Equal(new List(new IDataTypeValue[] { new String("a"), Null.Instance }), longer);
            // A SetAll that returns every value unchanged hands back the same instance instead of
            // a copy.
            Assert.Same(longer, longer.SetAll((i, v) => v));
            Assert.Empty((List)DataType.List.GetDefault());
        }
    }
}
