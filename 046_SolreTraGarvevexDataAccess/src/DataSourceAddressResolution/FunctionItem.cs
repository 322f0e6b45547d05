using System;
using SolreTra.Garvevex.DataAccess.RequestManagement;

namespace SolreTra.Garvevex.DataAccess.DataSourceAddressResolution
{
    /// <summary>Binds a function id to the supplier of the request that serves it.</summary>
    internal class FunctionItem
    {
        internal FunctionItem(FunctionId functionId, Func<IRequest> requestSupplier)
        {
            FunctionId = functionId;
            RequestSupplier = requestSupplier;
        }

        internal FunctionId FunctionId { get; private set; }

        internal Func<IRequest> RequestSupplier { get; private set; }
    }
}
