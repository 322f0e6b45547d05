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
    }
}
