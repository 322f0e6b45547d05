/*
 * Runs a request whose class is loaded by reflection from a separately loaded assembly. The
 * constructor loads that assembly once per process, finds the named type and checks that it
 * implements IRequest. Execute then creates a fresh instance and passes it the inherited function
 * id, reference and parameters, keeping its return value in the inherited result.
 */
using System;
using System.Reflection;
using SolreTra.Garvevex.DataAccess.DataSourceAddressResolution;
using SolreTra.Garvevex.DataAccess.RequestManagement;
using System.Threading;
using SolreTra.Garvevex.MSIClientLib.Configuration;

namespace SolreTra.Garvevex.DataAccess.LocalRequests
{
    class FCAccessRequestWrapper : SimpleLocalRequest
    {
        private Type _type;
        private Assembly _assembly;
        /// <summary>
        /// Shared by every wrapper and loaded by the first constructor call, so later calls reuse
        /// it whatever assembly name they pass.
        /// </summary>
        private static Assembly _fcAccessAssembly;

        public FCAccessRequestWrapper(string className, string assemblyName)
        {
            StartFCAccess(assemblyName);

            _assembly = _fcAccessAssembly;

            _type = _assembly.GetType(className);
            if (_type == null)
            {
                throw new ApplicationException("Unable to find the requested FCAccess class: " + className);
            }

            // make sure the class the caller is asking for is an IRequest
            if (typeof(IRequest).IsAssignableFrom(_type) == false)
            {
                throw new ApplicationException("Non-IRequest class specified for FCAccess function: " + className);
            }
        }

        protected override void Execute()
        {
            // A new request instance is built on each call, which needs a public parameterless
            // constructor.
            var constructor = _type.GetConstructor(Type.EmptyTypes);
            var request = (IRequest)constructor.Invoke(null);
            // functionId is cast through int, so it maps onto FunctionId by numeric value.
            var args = new RequestArgs((FunctionId)(int)functionId, reference, parameters);
            result = request.Execute(args);
        }

        /// <summary>
        /// Used to load the FCAccess assembly specified by the caller when
        /// an FCAccess command is executed.
        /// </summary>
        private void StartFCAccess(string assemblyName)
        {
            LazyInitializer.EnsureInitialized(ref _fcAccessAssembly, () => Assembly.LoadFrom(assemblyName));
        }
    }
}
