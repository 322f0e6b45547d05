using System;

namespace SolreTra.Garvevex.DataAccess.DataSourceAddressResolution
{ 
    /// <summary>
    /// This Object will contain assembly definition of a particular Data Source. Namespace_Class in Function.xml
    /// </summary>
    class DataSourceAssemblyItem
    {

        string assemblyName;
        string className;
        /// <summary>
        /// The loader in DataSourceAssemblyList fills only AssemblyName and ClassName; this stays
        /// null until something else sets it.
        /// </summary>
        Type dataSourceType;

        internal string AssemblyName
            {
                get { return assemblyName; }
                set { assemblyName = value; }
            }

            internal string ClassName
            {
                get { return className; }
                set { className = value; }
            }

            internal Type DataSourceType
            {
                get { return dataSourceType; }
                set { dataSourceType = value; }
            }

    }
}
