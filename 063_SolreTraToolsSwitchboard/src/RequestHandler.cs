using System;
using System.Threading;
using System.Threading.Tasks;
using Microsoft.Extensions.Logging;

namespace SolreTra.Tools.Switchboard;

/// <summary>
/// Handler base for dealing with Requests
/// </summary>
/// <typeparam name="TAdapter">Adapter type this Request Handler is specific for</typeparam>
/// <typeparam name="TRequest">Type of Request handled</typeparam>
/// <typeparam name="TResponse">Response object returned from this Handler</typeparam>
public abstract class RequestHandler<TAdapter, TRequest, TResponse> 
    : IRequestHandler<TAdapter, TRequest, TResponse>
    where TAdapter : Adapter
    where TRequest : Request<TResponse>
{
    /// <summary>
    /// Adapter property - may not be set before Execute is called
    /// </summary>
    public TAdapter Adapter { get; private set; }

    /// <summary>
    /// Bus property - may not be set before Execute is called
    /// </summary>
    public Bus Bus { get; private set; }

    /// <summary>
    /// Request property - may not be set before Execute is called
    /// </summary>
    public TRequest Request { get; private set; }
    /// <summary>
    /// Logger to be used by Handlers
    /// </summary>
    public ILogger Log { get; private set; }

    /// <summary>
    /// The public method used by the Bus to Execute a request
    /// </summary>
    /// <param name="cancellationToken"></param>
    /// <returns></returns>
    /// <exception cref="InvalidOperationException">Thrown if Receive hasn't been called</exception>
    /// <remarks>
    /// Execute takes care of validating the Adapter and providing cancellation services for this request
    ///   before calling Work.
    /// </remarks>
    public async Task<TResponse> Execute(CancellationToken cancellationToken)
    {
        // Receive assigns Request, so a null Request means the handler was never loaded; a null
        // request passed to Receive would also fail here.
        if (Request == null)
            throw new InvalidOperationException("Must call Receive first");

        // The adapter is validated on every execution, before Work, and with the same token, so
        // cancellation can stop validation too.
        await Adapter.Validate(cancellationToken).ConfigureAwait(false);

        // Work receives the combined token from the Bus, which fires on caller cancellation or bus
        // disposal.
        return await Work(cancellationToken).ConfigureAwait(false);
    }

    /// <summary>
    /// Load the Handler with the state it needs for execution
    /// </summary>
    /// <param name="request"></param>
    /// <param name="bus"></param>
    /// <param name="adapter"></param>
    /// <param name="logger"></param>
    /// <exception cref="InvalidOperationException"></exception>
    /// <remarks>
    /// Receive can only be called one time.
    /// </remarks>
    public void Receive(TRequest request, Bus bus, TAdapter adapter, ILogger logger)
    {
        // Guards on Request alone, so a first call with a null request does not count and Receive
        // can be called again.
        if (Request != null)
            throw new InvalidOperationException("Cannot call Receive twice");

        Request = request;
        Bus = bus;
        Adapter = adapter;
        // The logger is the handler-named logger created by the Bus, not the request logger.
        Log = logger;
    }

    /// <summary>
    /// Logic that must be implemented for each Handler type
    /// </summary>
    /// <param name="cancellationToken"></param>
    /// <returns></returns>
    protected abstract Task<TResponse> Work(CancellationToken cancellationToken);
}
