using System.Threading;
using SolreTra.Garvevex.DataAccess.Types;

namespace SolreTra.Garvevex.DataAccess.LocalRequests
{
    /// <summary>
    /// Bacnet Ip Adapter implementation
    /// </summary>
    class BacnetIpAdapter : MceAdapter
    {
        /// <summary>
        /// singleton instance
        /// </summary>
        private static BacnetIpAdapter instance;

        /// <summary>
        /// construct an instance
        /// </summary>
        private BacnetIpAdapter() { }

        /// <summary>
        /// return bip dll name which used  for load the dll to get the supported methods
        /// </summary>
        protected override string DllName
        {
            // This name must match the native library file that the base adapter loads.
            get
            {
                return "bipmce.dll";
            }
        }
        /// <summary>
        /// return  bip class name 
        /// </summary>
        protected override string ClassName
        {
            get
            {
                // This must match the class name the base adapter looks up.
                return "BacnetIpAdapter";
            }
        }
        /// <summary>
        /// return bip friendly name
        /// </summary>
        protected override string FriendlyName
        {
            get
            {
                return "BACnet IP MCE";
            }
        }

        /// <summary>
        /// get the instance of Bacnet ip adapter
        /// </summary>
        internal static IServiceAdapter Instance
        {
            get
            {
                // EnsureInitialized can run the factory more than once when threads race, but only
                // one instance is published and all later calls return that one.
                return LazyInitializer.EnsureInitialized(ref instance, () => new BacnetIpAdapter()); ;
            }
        }
    }
}
