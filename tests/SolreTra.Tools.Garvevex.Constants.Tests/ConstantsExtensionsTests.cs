/*
 * Checks how the constant enums turn into text and back. AsString writes the underlying number,
 * AsEnum parses only that number, and GetDisplayString gives a label only for members that carry
 * one.
 */
using System.Reflection;
using SolreTra.Tools.Garvevex.Constants;
using Xunit;

namespace SolreTra.Tools.Garvevex.Constants.Tests
{
    public class ConstantsExtensionsTests
    {
        [Fact]
        public void AsStringGivesTheNumberAndAsEnumReadsItBack()
        {
            // Device is written as "8", its number, not its member name.
            Assert.Equal("8", ClassSet.Device.AsString());
            Assert.Equal("85", AttributeSet.PresentValue.AsString());
            Assert.Equal(ClassSet.Device, "8".AsEnum<ClassSet>());
            Assert.Equal(AttributeSet.MacAddress, "2858".AsEnum<AttributeSet>());
        }

        [Fact]
        public void AsEnumRefusesNamesAndNumbersTooLarge()
        {
            // Only digits parse: the member name and a number beyond ushort are refused (the
            // reflection call may wrap the parse error).
            Assert.IsType<System.FormatException>(Cause(Assert.ThrowsAny<System.Exception>(() => "Device".AsEnum<ClassSet>())));
            // 70000 is above 65535, so the parse overflows rather than failing on format.
            Assert.IsType<System.OverflowException>(Cause(Assert.ThrowsAny<System.Exception>(() => "70000".AsEnum<ClassSet>())));
        }

        /// <summary>
        /// Unwraps one level of TargetInvocationException so the assertions see the parse error
        /// whether or not AsEnum reaches the parser through reflection.
        /// </summary>
        static System.Exception Cause(System.Exception e) => e is TargetInvocationException t ? t.InnerException : e;

        [Fact]
        public void GetDisplayStringGivesTheLabelOrNull()
        {
            Assert.Equal("Europe Romutec", DeviceRegionCategorySet.EuropeRomutec.GetDisplayString());
            Assert.Equal("en_US", LocaleSet.en_US.GetDisplayString());
            // A member without a label gives null.
            Assert.Null(ClassSet.Device.GetDisplayString());
            // An undefined value such as 999 also gives null instead of throwing.
            Assert.Null(((DeviceRegionCategorySet)999).GetDisplayString());
        }
    }
}
