/*
 * Checks that a named DataSet survives conversion to ADO XML and back while the thread culture is
 * de-DE, where 1.5 is written as 1,5 under culture formatting. The row must return with the same
 * string and the same double.
 */
using System.Data;
using System.Globalization;
using System.Threading;
using SolreTra.Garvevex.DataAccess.Fdb.LocalRequests;
using Xunit;

namespace SolreTra.Garvevex.DataAccess.Tests
{
    public class AdoQuerySupportTests
    {
        /// <summary>A named data set goes to ADO XML and back on a machine whose culture uses a decimal comma.</summary>
        [Fact]
        public void NamedDataSetRoundTripsUnderAGermanCulture()
        {
            var ds = new DataSet("Points");
            var table = ds.Tables.Add("Point");
            table.Columns.Add("Name", typeof(string));
            table.Columns.Add("Value", typeof(double));
            table.Rows.Add("AV-1", 1.5);
            CultureInfo culture = Thread.CurrentThread.CurrentCulture;
            Thread.CurrentThread.CurrentCulture = new CultureInfo("de-DE");
            try
            {
                DataTable back = AdoQuerySupport.LoadDSFromADOXML(AdoQuerySupport.DStoADOXML(ds)).Tables[0];
                Assert.Equal(1, back.Rows.Count);
                Assert.Equal(new object[] { "AV-1", 1.5 }, back.Rows[0].ItemArray);
            }
            finally
            {
                // The original culture is restored in finally so later tests on this thread keep
                // their own culture.
                Thread.CurrentThread.CurrentCulture = culture;
            }
        }
    }
}
