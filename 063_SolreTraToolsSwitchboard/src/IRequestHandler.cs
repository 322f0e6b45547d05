using Microsoft.Extensions.Logging;

namespace SolreTra.Tools.Switchboard;

/// <summary>
/// Basic contract for a Request Handler making use of the Request >> Handler >> Adapter pattern
/// </summary>
/// <typeparam name="TAdapter">Adapter type used within the specific Request >> Handler combination</typeparam>
/// <typeparam name="TRequest">Type of Request that this handler works on</typeparam>
/// <typeparam name="TResponse">Return type - usually a Task or non-void value</typeparam>
/// <remarks>
/// The Intersection of the three generics result in an implementation of <see cref="Bus.Submit{T}(Request{T}, System.Threading.CancellationToken?)"/>
/// </remarks>
public interface IRequestHandler<TAdapter, TRequest, TResponse> 
    : IExecutor<TResponse>
    where TAdapter : Adapter
    where TRequest : Request<TResponse>
{
    /// <summary>
    /// Receive information the handler needs to do it's work
    /// </summary>
    /// <param name="request"></param>
    /// <param name="bus"></param>
    /// <param name="adapter"></param>
    /// <param name="logger"></param>
    /// <remarks>
    /// Receive will be called by the Bus before Execute is called to allow a Handler
    /// to prepare itself for work.  Even if a Adapter might not be needed immediately
    /// it can be provided to make logging and error handling easier to manage.
    /// </remarks>
    void Receive(TRequest request, Bus bus, TAdapter adapter, ILogger logger);
    /// <summary>
    /// Adapter available to the Handler 
    /// </summary>
    TAdapter Adapter { get; }
    /// <summary>
    /// Bus made available for a Request Handler to be able to escalate work
    /// </summary>
    Bus Bus { get; }
    /// <summary>
    /// Logger for Handler use - in case the Handler has to perform more work than the request it received
    /// </summary>
    ILogger Log { get; }
}
