namespace SolreTra.Garvevex.DataAccess.LocalRequests
{
    /// <summary>
    /// XPath queries for get archive hardware objects attributes 
    /// </summary>
    static class ArchiveHardwareObjectHelper
    {
        /// <summary>
        /// Xpath query to get archive hardware objects attributes 
        /// </summary>
        /// <param name="nsPrefix">name space prefix</param>
        /// <returns>Xpath query to get archive hardware objects attributes </returns>
        internal static string SelectionAttributeValuesQuery(string nsPrefix)
        {
            // nsPrefix is inserted in front of every step, so it must be a prefix that is declared
            // in the namespace manager used to run the query.
            return string.Format("/{0}:objects/{0}:object[@classid = '575']/{0}:property[@id = '3894' or @id = '3926' or @id = '3927' or @id = '6001'" +
                                 " or @id = '3383' or @id = '3384']", nsPrefix);
        }
    }
}
