using SolreTra.Garvevex.DataAccess.Types;
using System.Threading;
namespace SolreTra.Garvevex.DataAccess.LocalRequests
{
    /// <summary>
    /// Bluetooth Adaptor implementation
    /// </summary>
    class BluetoothAdaptor : MceAdapter
    {
        /// <summary>
        /// singleton instance
        /// </summary>
        private static BluetoothAdaptor instance;

        /// <summary>
        /// construct an instance
        /// </summary>
        private BluetoothAdaptor() { }

        /// <summary>
        /// return bluetooth dll name which used  for load the dll to get the supported methods
        /// </summary>
        protected override string DllName
        {
            get
            {
                // This name must match the native library file that the base adapter loads.
                return "bluetoothmce.dll";
            }
        }
        /// <summary>
        /// return bluetooth class name 
        /// </summary>
        protected override string ClassName
        {
            get
            {
                // The lookup name is spelled "Adapter" although the type here is BluetoothAdaptor;
                // it must match what the library exposes.
                return "BluetoothAdapter";
            }
        }
        /// <summary>
        /// return bluetooth friendly name
        /// </summary>
        protected override string FriendlyName
        {
            get
            {
                return "Bluetooth MCE";
            }
        }

        /// <summary>
        /// get the instance of bluetooth adapter
        /// </summary>
        internal static IServiceAdapter Instance
        {
            get
            {
                // EnsureInitialized can run the factory more than once when threads race, but only
                // one instance is published and all later calls return that one.
                return LazyInitializer.EnsureInitialized(ref instance, () => new BluetoothAdaptor()); ;
            }
        }
    }
}
