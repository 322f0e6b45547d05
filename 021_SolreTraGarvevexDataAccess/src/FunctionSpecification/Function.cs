namespace SolreTra.Garvevex.DataAccess.FunctionSpecification
{
    using SolreTra.Garvevex.DataAccess.DataSourceAddressResolution;

    /// <summary>
    /// Function class, implements the <see cref="SolreTra.Garvevex.DataAccess.FunctionSpecification.IFunction" />
    /// </summary>
    /// <seealso cref="SolreTra.Garvevex.DataAccess.FunctionSpecification.IFunction" />
    public class Function : IFunction
    {
        /// <summary>
        /// Stores The Function Identifier
        /// </summary>
        private ushort functionId;

        /// <summary>
        /// Stores The Resolver
        /// </summary>
        private DataSourceAddressResolver resolver;

        /// <summary>
        /// Gets the local data sources.
        /// </summary>
        /// <returns>
        /// Returns a data source array
        /// </returns>
        public DataSource[] GetLocalDataSources()
        {
            // Returns the resolver's array itself, not a copy, so callers share it.
            return this.resolver.DataSource;
        }

        /// <summary>
        /// Gets the function id.
        /// </summary>
        /// <value>
        /// The id.
        /// </value>
        public ushort Id
        {
            get
            {
                return this.functionId;
            }
        }

        /// <summary>
        /// Gets the Function Instance.
        /// </summary>
        /// <param name="functionId">The function id.</param>
        /// <param name="destination">The destination.</param>
        /// <param name="requestType">Type of the request.</param>
        /// <returns>
        /// Returns A Function Instance
        /// </returns>
        public static IFunction GetFunctionInstance(ushort functionId, DataReference destination, RequestType requestType)
        {
            // The function id is stored both in the instance and in its resolver so both report
            // the same id.
            Function result = new Function() { functionId = functionId, resolver = new DataSourceAddressResolver() { FunctionId = functionId, DataReference = destination, RequestType = requestType } };
            // Data source location is resolved once here, so GetLocalDataSources later returns
            // that result without querying again.
            result.resolver.FindDataSourceLocation();
            return result;
        }
    }
}
