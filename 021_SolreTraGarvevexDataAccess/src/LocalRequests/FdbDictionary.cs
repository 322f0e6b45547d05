/*
 * Looks up the display text for an enum element by set and element id through a stored procedure
 * and returns the text column of the first row returned.
 */
using SolreTra.Garvevex.DataAccess.DataTypes;
using SolreTra.Garvevex.DataAccess.Fdb;
using SolreTra.GarvevexIII.Constants;
using SolreTra.Garvevex.DataAccess;
using SolreTra.Garvevex.DataAccess.LocalRequests;
using SolreTra.Garvevex.DataAccess.Fdb.LocalRequests;

namespace SolreTra.Garvevex.DataAccess.LocalRequests
{
    internal class FdbDictionary
    {
        internal static string GetEnumText(EnumSets setId, ushort elementId)
        {
            FdbStoredProcWrapper fdb = new FdbStoredProcWrapper();

            System.Data.DataSet ds = fdb.FDBGetEnumValues((int)setId, elementId, "");
            // An empty result table makes Rows[0] throw IndexOutOfRangeException; it does not
            // return null.
            return (string)ds.Tables[0].Rows[0]["text"];
        }

        internal static string GetEnumText(SolreTra.Garvevex.DataAccess.DataTypes.CustomSerializableGarvevexEnum enumVal)
        {
            return GetEnumText((EnumSets)enumVal.SetId, enumVal.ElementId);
        }
    }
}
