/*
 * Runs a request class named at construction, loaded from an assembly file, as a
 * SimpleLocalRequest. The constructor loads that assembly and checks that the class exists and
 * implements IRequest. Each Execute creates a new instance with the parameterless constructor and
 * passes it the function id, reference and parameters.
 */
using System;
using System.Reflection;
using System.Threading;
using SolreTra.Garvevex.DataAccess.DataSourceAddressResolution;
using SolreTra.Garvevex.DataAccess.RequestManagement;

namespace SolreTra.Garvevex.DataAccess.LocalRequests
{
    internal class FCAccessRequestWrapper : SimpleLocalRequest
    {
        private Type _type;
        private Assembly _assembly;
        /// <summary>
        /// Shared by all instances. Once one assembly is loaded, later assemblyName values are
        /// ignored.
        /// </summary>
        private static Assembly _fcAccessAssembly;

        public FCAccessRequestWrapper(string className, string assemblyName)
        {
            StartFCAccess(assemblyName);
            _assembly = _fcAccessAssembly;
            _type = _assembly.GetType(className);
            if(_type == null)
            {
                throw new ApplicationException("Unable to find the requested FCAccess class: " + className);
            }
            if(!typeof(IRequest).IsAssignableFrom(_type))
            {
                throw new ApplicationException("Non-IRequest class specified for FCAccess function: " + className);
            }
        }

        protected override void Execute()
        {
            ConstructorInfo constructor = _type.GetConstructor(Type.EmptyTypes);
            IRequest request = (IRequest)constructor.Invoke(null);
            RequestArgs args = new RequestArgs((FunctionId)(int)functionId, reference, parameters);
            result = request.Execute(args);
        }

        private void StartFCAccess(string assemblyName)
        {
            LazyInitializer.EnsureInitialized(ref _fcAccessAssembly, () => Assembly.LoadFrom(assemblyName));
        }
    }
}
