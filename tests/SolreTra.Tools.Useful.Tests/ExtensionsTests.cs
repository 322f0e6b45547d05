using System;
using System.IO;
using SolreTra.Tools.Useful.Extensions;
using SolreTra.Tools.Useful.IO;
using Xunit;

namespace SolreTra.Tools.Useful.Tests
{
    public class ExtensionsTests
    {
        [Fact]
        public void ParsingFollowsTheFailureOption()
        {
            Assert.Equal(-12, "-12".ToInt32(ParseFailureHandlingOptions.ThrowException));
            Assert.Equal(0, "x".ToInt32(ParseFailureHandlingOptions.ReturnDefault));
            Assert.Throws<FormatException>(() => "70000".ToUInt16(ParseFailureHandlingOptions.ThrowNewException));
            Assert.True("1".ToBoolean());
            Assert.False("no".ToBoolean(false) || "0".ToBoolean(true));
            Assert.Equal("0.1", 0.1f.ToRoundtripableString().ToFloat().AsString());
            Assert.Equal("2:1", DayOfWeek.Tuesday.AsString() + ":" + true.AsString());
        }

        [Fact]
        public void StreamNumbersKeepTheirByteOrder()
        {
            using (var stream = new MemoryStream())
            {
                stream.WriteUInt32(0x01020304, Endianness.BigEndian);
                stream.WriteDouble(-2.5, Endianness.LittleEndian);
                stream.WriteLengthEncodedUtf8String("é", Endianness.BigEndian);

                Assert.Equal(new byte[] { 1, 2, 3, 4 }, new ArraySegment<byte>(stream.ToArray(), 0, 4));
                stream.Position = 0;
                Assert.Equal(0x01020304u, stream.ReadUInt32(Endianness.BigEndian));
                Assert.Equal(-2.5, stream.ReadDouble(Endianness.LittleEndian));
                Assert.Equal("é", stream.ReadLengthEncodedUtf8String(Endianness.BigEndian));
            }
        }
    }
}
