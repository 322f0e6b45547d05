/*
 * Checks how ObjectInstance.Deserialize handles elements closed by an explicit end tag with
 * nothing inside. An object with no property children gives an empty attribute list, and an empty
 * property still takes its own slot with a null value, so the next property keeps its value.
 */
using SolreTra.Garvevex.DataAccess.DataTypes;
using Xunit;

namespace SolreTra.Garvevex.DataAccess.Tests
{
    /// <summary>The data types read from request and CAF XML.</summary>
    public class DataTypesTests
    {
        [Fact]
        public void ObjectWithAnEndTagAndNoPropertiesHasNoAttributes()
        {
            var obj = ObjectInstance.Deserialize("<object ref=\"SITE:NAE1/$MSTP:1:4:8:4194303\" classid=\"8\"></object>");
            Assert.Empty(obj.Attributes);
        }

        [Fact]
        public void PropertyWithAnEndTagAndNoDataLeavesTheNextPropertyItsValue()
        {
            var obj = ObjectInstance.Deserialize("<object ref=\"SITE:NAE1/$MSTP:1:4:8:4194303\" classid=\"8\"><property id=\"77\"></property>" +
                "<property id=\"2390\"><data><string>AHU-1</string></data></property></object>");
            // There are two entries rather than one because the empty property is counted in order
            // and is not merged with the string property after it.
            Assert.Equal(2, obj.Attributes.Length);
            Assert.Null(obj.Attributes[0].Value);
            Assert.Equal("AHU-1", obj.Attributes[1].Value);
        }
    }
}
