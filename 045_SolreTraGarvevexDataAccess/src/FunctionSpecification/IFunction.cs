using SolreTra.Garvevex.DataAccess.DataSourceAddressResolution;

namespace SolreTra.Garvevex.DataAccess.FunctionSpecification
{
    /// <summary>
    /// A function with an id and the local data sources that serve it.
    /// </summary>
    public interface IFunction
    {
        ushort Id
        {
            get;
        }

        /// <summary>
        /// Returns the data sources that can serve this function locally.
        /// </summary>
        DataSource[] GetLocalDataSources();
    }
}
