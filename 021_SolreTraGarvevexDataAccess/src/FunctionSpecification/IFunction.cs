using SolreTra.Garvevex.DataAccess.DataSourceAddressResolution;

namespace SolreTra.Garvevex.DataAccess.FunctionSpecification
{
    /// <summary>
    /// Every Function defined in the Function xml is implemented as an interface.
    /// The Implementation of this should be a class which implements this Interface.
    /// If you need to add a new functionality just extend this Interface with the 
    /// function with its signature and implement any class with the IFunction Interface
    /// </summary>
    public interface IFunction
    {

        /// <summary>
        /// This method should produce the DataSource[] to be returned based on CCTConfiguration
        /// file in the same order as defined in Function.xml.
        ///  The DataSource is an enum provided by CCT to be passed back and forth between Instances.
        /// </summary>
        /// <returns>DataSource[]</returns>
        DataSource[] GetLocalDataSources();

        /// <summary>
        /// This property returns the ushort - Function Id possibly  from a enum
        /// in well defined place
        /// </summary>
        ushort Id
        {
            // Expected to be a CCTFunctionId value, because the function table is keyed by the
            // ushort of the member named in Function.xml. Other values find no entry there.
            get;
        }
    }
}
