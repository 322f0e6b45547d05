using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Threading.Tasks;
using Microsoft.Extensions.Logging;

namespace SolreTra.Tools.Switchboard;

/// <summary>
/// The main Request -> Handler Executor and Event Dispatcher for an Adapter environment
/// </summary>
public sealed class Bus : IDisposable
{
    /// <summary>
    /// Construct a new Bus for a given Adapter instance
    /// </summary>
    /// <param name="adapter"></param>
    /// <param name="logFactory"></param>
    /// <exception cref="ArgumentNullException"></exception>
    public Bus(Adapter adapter, ILoggerFactory logFactory)
    {
        // The factory is kept so per-request and per-handler loggers can be created later in
        // FindHandler.
        LogFactory = logFactory;
        Log = LogFactory.CreateLogger(typeof(Bus).FullName);

        // The adapter is checked before PostHandlers so a null adapter throws
        // ArgumentNullException instead of failing inside the call.
        Adapter = adapter ?? throw new ArgumentNullException(nameof(adapter));
        Adapter.PostHandlers(this);

        // Interlocked keeps BusID unique across buses built on different threads; the first Bus
        // gets 1.
        BusID = Interlocked.Increment(ref BusCount);

        // AsyncLocal gives each async flow its own nesting depth, so concurrent top-level
        // submissions do not see each other's count.
        NestingLevel = new AsyncLocal<int>();
        NestingLevel.Value = 0;
    }

    /// <summary>
    /// Construct a new Bus with a NullLogger (logging disabled)
    /// </summary>
    /// <param name="adapter"></param>
    public Bus(Adapter adapter) : this(adapter, new Microsoft.Extensions.Logging.Abstractions.NullLoggerFactory()) { }

    readonly ILoggerFactory LogFactory;
    readonly ILogger Log;

    /// <summary>
    /// Submit a Request to be handled a single time, without an external cancellation token
    /// </summary>
    /// <typeparam name="T">Type of result returned</typeparam>
    /// <param name="request">Request to be handled</param>
    /// <returns>Task with the result</returns>
    public async Task<T> Submit<T>(Request<T> request)
    {
        // Null means no external token, so only the bus's own Canceller can cancel the request.
        return await Submit(request, null);
    }

    /// <summary>
    /// Submit a Request to be handled a single time
    /// </summary>
    /// <typeparam name="T">Type of result returned</typeparam>
    /// <param name="request">Request to be handled</param>
    /// <param name="cancellationToken"></param>
    /// <returns>Task with the result</returns>
    /// <remarks>
    /// At method entry each Request is assigned a unique ID to keep all log entries encompassing this method
    /// </remarks>
    /// <exception cref="ArgumentNullException"></exception>
    /// <exception cref="ObjectDisposedException"></exception>
    /// <exception cref="InvalidOperationException">Thrown when a request is submitted twice</exception>
    public async Task<T> Submit<T>(Request<T> request, CancellationToken? cancellationToken)
    {
        if (request == null)
        {
            throw new ArgumentNullException(nameof(request));
        }

        // Checked before any handler is created, so a disposed bus never instantiates a handler or
        // consumes a request ID.
        CheckDisposed();

        (var handler, var handlerInfo) = GetExecutor(request);

        // Request IDs are unique per Bus only; two buses can both issue #1, which is why BusID
        // travels in the same scope.
        long requestID = Interlocked.Increment(ref RequestCount);

        Dictionary<string, object> states = new Dictionary<string, object>
        {
            { "RequestID", requestID },
            { "BusID", BusID }
        };

        using (var _ = Log.BeginScope(states))
        {
            Log.LogTrace("New {RequestType} #{RequestID}", request.GetType(), requestID);
            // Incremented before the inner try, so a handler that submits a nested request sees a
            // depth of 2 or more and its failure is logged once, at the top.
            NestingLevel.Value++;
            try
            {
                using (var requestLogScope = handlerInfo.RequestLog.BeginScope(states))
                {
                    // Validation runs before Capture, so a request that fails validation is not
                    // marked submitted and can be corrected and submitted again.
                    request.Validate(handlerInfo.RequestLog);

                    // Capture throws InvalidOperationException on a second submission; this
                    // happens after a handler instance was already created and had Receive called.
                    request.Capture();

                    using (var adapterLogScope = Adapter.BeginLogScope(states))
                    {
                        CancellationTokenSource? combinedSource = null;
                        CancellationToken combinedToken;
                        // An explicit CancellationToken.None is treated the same as null, avoiding
                        // a linked source that could never be cancelled from outside.
                        if (cancellationToken is CancellationToken provided &&
                            !cancellationToken.Equals(CancellationToken.None))
                        {
                            // The linked source cancels when either the caller's token or the
                            // bus's Dispose fires; it is disposed in the finally below.
                            combinedSource = CancellationTokenSource.CreateLinkedTokenSource(provided, Canceller.Token);
                            combinedToken = combinedSource.Token;
                        }
                        else
                        {
                            combinedToken = Canceller.Token;
                        }

                        try
                        {
                            using (var handlerLogScope = handlerInfo.HandlerLog.BeginScope(states))
                            {
                                // ConfigureAwait(false) lets the continuation run on any thread;
                                // AsyncLocal still flows, so the NestingLevel decrement stays
                                // correct.
                                return await handler.Execute(combinedToken).ConfigureAwait(false);
                            }
                        }
                        finally
                        {
                            // Complete runs whether the handler succeeds, throws or is cancelled,
                            // so Completed means finished, not succeeded.
                            request.Complete();

                            if (combinedSource is not null)
                            {
                                combinedSource.Dispose();
                            }
                        }
                    }
                }
            }
            catch(Exception ex)
            {
                // Only the outermost request logs, so an exception rethrown through nested
                // submissions is logged once rather than at every level.
                if (NestingLevel.Value == 1)
                {
                    // only logging exceptions thrown when we're executing the topmost request
                    Log.LogError(ex, "Exception while handling Request");
                }

                // The exception is rethrown unchanged to the submitter after logging.
                throw;
            }
            finally
            {
                NestingLevel.Value--;
            }
        }
    }

    /// <summary>
    /// Register all valid handler types in the Assembly provided
    /// </summary>
    /// <param name="assembly"></param>
    /// <exception cref="ArgumentNullException"></exception>
    /// <exception cref="ObjectDisposedException"></exception>
    public void RegisterAssembly(Assembly assembly)
    {
        if (assembly == null)
        {
            throw new ArgumentNullException(nameof(assembly));
        }

        CheckDisposed();

        // GetTypes throws ReflectionTypeLoadException if any type in the assembly cannot load;
        // nothing is added in that case.
        var potential = assembly.GetTypes().Where(type => IsPotentialHandlerType(type));
        // No de-duplication: registering the same assembly twice lists each type twice, which
        // FindHandler tolerates because ties keep the first match.
        AllHandlers.AddRange(potential);
    }

    /// <summary>
    /// Register a type that is assumed to be a valid Request Handler (an Event Handler counts)
    /// </summary>
    /// <param name="type"></param>
    /// <exception cref="ArgumentNullException"></exception>
    /// <exception cref="ObjectDisposedException"></exception>
    public void RegisterType(Type type)
    {
        if (type == null)
        {
            throw new ArgumentNullException(nameof(type));
        }

        CheckDisposed();

        if (!IsPotentialHandlerType(type))
        {
            throw new ArgumentException("This type will never be used by this Bus", nameof(type));
        }

        AllHandlers.Add(type);
    }

    /// <summary>
    /// List&lt;Type&gt; is not thread-safe; registration is expected to finish before requests are
    /// submitted concurrently.
    /// </summary>
    internal readonly List<Type> AllHandlers = new List<Type>();

    long RequestCount = 0;

    static long BusCount = 0;
    public long BusID { get; }

    AsyncLocal<int> NestingLevel;



    /// <summary>
    /// Keyed by the concrete request type only; the adapter is fixed per Bus, so it need not be
    /// part of the key.
    /// </summary>
    private readonly ConcurrentDictionary<Type, HandlerInfo> HandlerCache = new ConcurrentDictionary<Type, HandlerInfo>();
    private readonly CancellationTokenSource Canceller = new CancellationTokenSource();


    /// <summary>
    /// Prepare the Executor for the Request provided
    /// </summary>
    /// <typeparam name="T"></typeparam>
    /// <param name="request"></param>
    /// <returns></returns>
    private (IExecutor<T>, HandlerInfo) GetExecutor<T>(Request<T> request)
    {
        var handlerInfo = FindHandler(request);

        // Each submission gets a fresh handler instance, which matches Receive being allowed only
        // once per handler.
        var instance = Activator.CreateInstance(handlerInfo.Type);

        handlerInfo.ReceiveMethod.Invoke(instance, new object[] { request, this, Adapter, handlerInfo.HandlerLog });

        return ((IExecutor<T>)instance, handlerInfo);
    }

    /// <summary>
    /// Find the Handler for a given Request - cache the result each time
    /// </summary>
    /// <typeparam name="T"></typeparam>
    /// <param name="request"></param>
    /// <returns></returns>
    /// <exception cref="NotImplementedException"></exception>
    private HandlerInfo FindHandler<T>(Request<T> request)
    {
        // A cache miss under concurrency can resolve the same type twice; the indexer write at the
        // end keeps the last result, which is equivalent.
        if (HandlerCache.TryGetValue(request.GetType(), out HandlerInfo? cachedInfo))
        {
            return cachedInfo;
        }

        var requestType = request.GetType();
        var adapterType = Adapter.GetType();

        Type? bestHandler = null;
        Type? bestAdapterType = null;
        MethodInfo? bestReceiveMethod = null;

        foreach (var type in AllHandlers)
        {
            Type handlerInterface = GetHandlerInterface(type);

            Type concreteType;

            // For a generic request such as Foo<X>, an open generic handler with one type
            // parameter is closed over either the response type T or the request's first generic
            // argument.
            if (requestType.IsGenericType && type.IsGenericType)
            {
                if (type.GetGenericArguments().Count() != 1)
                    continue;

                // Index 2 is TResponse in IRequestHandler<TAdapter, TRequest, TResponse>.
                var responseType = handlerInterface.GetGenericArguments()[2];

                try
                {
                    if (responseType.IsGenericParameter && responseType.Equals(type.GetGenericArguments()[0]))
                    {
                        concreteType = type.MakeGenericType(typeof(T));
                        handlerInterface = GetHandlerInterface(concreteType);
                    }
                    else
                    {
                        concreteType = type.MakeGenericType(requestType.GetGenericArguments()[0]);
                        handlerInterface = GetHandlerInterface(concreteType);
                    }
                }
                catch (ArgumentException)
                {
                    // The argument does not satisfy this handler's constraints, so it cannot match.
                    continue;
                }
            }
            else
            {
                concreteType = type;
            }

            var interfaceGenericArguments = handlerInterface.GetGenericArguments();

            // A handler matches only on exact request and response types, while its adapter type
            // may be any base of the bus's adapter.
            if (requestType.Equals(interfaceGenericArguments[1])
                && typeof(T).Equals(interfaceGenericArguments[2])
                && interfaceGenericArguments[0].IsAssignableFrom(adapterType))
            {
                // Deeper adapter types are more specific: a handler for a subclass of Adapter at
                // depth 2 beats one for Adapter at depth 1. Equal depth keeps the earlier
                // registration.
                if (bestAdapterType == null || GetInheritanceDepth(interfaceGenericArguments[0]) > GetInheritanceDepth(bestAdapterType))
                {
                    bestAdapterType = interfaceGenericArguments[0];
                    bestHandler = concreteType;
                    bestReceiveMethod = handlerInterface.GetMethod(nameof(IRequestHandler<Adapter, Request<object>, object>.Receive));
                }

                // An exact adapter match cannot be beaten, so the search stops early.
                if (bestAdapterType != null && bestAdapterType.Equals(adapterType))
                {
                    break; // Found exact Adapter match
                }
            }
        }

        if (bestReceiveMethod == null || bestHandler == null)
        {
            // Failed lookups are not cached, so every submission of an unhandled type scans
            // AllHandlers again.
            throw new NotImplementedException("No Handler for " + requestType.FullName + " + " + adapterType.FullName + " is available");
        }

        var handlerInfo = new HandlerInfo
        {
            Type = bestHandler,
            ReceiveMethod = bestReceiveMethod,
            RequestLog = GetLogger(request),
            HandlerLog = GetLogger(bestHandler)
        };

        Log.LogTrace("Found Handler {Handler} for Request type {Request} with Adapter {Adapter}", bestHandler.FullName, requestType, adapterType);

        HandlerCache[requestType] = handlerInfo;

        return handlerInfo;
    }

    /// <summary>
    /// A Type gets a logger named by that type; any other object by its runtime type, so the
    /// request logger is named after the request class.
    /// </summary>
    private ILogger GetLogger(object obj)
    {
        if (obj is Type asType)
            return LogFactory.CreateLogger(asType.FullName);

        return LogFactory.CreateLogger(obj.GetType().FullName);
    }

    /// <summary>
    /// Determine if a given Type is a potential Handler for Requests
    /// </summary>
    /// <param name="type"></param>
    /// <returns></returns>
    internal bool IsPotentialHandlerType(Type type)
    {
        if (type.IsClass && !type.IsAbstract)
        {
            // Handler classes with more than one generic parameter are rejected, since FindHandler
            // can only close a single parameter.
            if (!type.IsGenericType || type.GetGenericArguments().Length <= 1)
            {
                // Filtering by the bus's adapter here keeps handlers for unrelated adapters out of
                // AllHandlers.
                return type.GetInterfaces().Any(iface => iface.IsGenericType
                     && iface.GetGenericTypeDefinition().Equals(typeof(IRequestHandler<,,>))
                     && iface.GetGenericArguments()[0].IsAssignableFrom(Adapter.GetType()));
            }
        }

        return false;
    }

    /// <summary>
    /// Retrieve the unique Handler interface for a given type
    /// </summary>
    /// <param name="t"></param>
    /// <returns></returns>
    /// <exception cref="ArgumentException"></exception>
    internal static Type GetHandlerInterface(Type t)
    {
        // If a type implements several IRequestHandler interfaces, only the first one reported by
        // reflection is used.
        return t.GetInterfaces().FirstOrDefault(iface => iface.IsGenericType && iface.GetGenericTypeDefinition().Equals(typeof(IRequestHandler<,,>))) 
            ?? throw new ArgumentException("No IRequestHandler interface on the supplied type", nameof(t));
    }

    /// <summary>
    /// Recursively determine the inheritance depth for a given type
    /// </summary>
    /// <param name="type"></param>
    /// <param name="count"></param>
    /// <returns></returns>
    /// <remarks>
    /// Inheritance depth is a measure of how many steps in the tree we need to take to reach object
    /// </remarks>
    internal static int GetInheritanceDepth(Type type, int count = 0)
    {
        // A null check covers interfaces, whose BaseType is null; System.Object itself has depth
        // 0.
        if (type == typeof(object) || type == null)
            return count;

        return GetInheritanceDepth(type.BaseType, count += 1);
    }

    /// <summary>
    /// The Adapter originally provided
    /// </summary>
    Adapter Adapter { get; set; }

    volatile bool Disposed;
    public void Dispose()
    {
        if (Disposed)
        {
            return;
        }

        // Setting the flag before cancelling stops new submissions, while in-flight ones see their
        // token cancelled.
        Disposed = true;

        Canceller.Cancel();
        // In-flight requests that later read Canceller.Token may get ObjectDisposedException.
        Canceller.Dispose();

        GC.SuppressFinalize(this);
    }

    private void CheckDisposed()
    {
        if (Disposed)
        {
            throw new ObjectDisposedException(nameof(Bus));
        }
    }

    internal class HandlerInfo
    {
        internal Type Type;
        internal MethodInfo ReceiveMethod;
        internal ILogger RequestLog;
        internal ILogger HandlerLog;
    }

}
