using System;
using System.Collections.Generic;
using System.Threading;
using System.Threading.Tasks;
using Microsoft.Extensions.Logging;
using Microsoft.Extensions.Logging.Abstractions;

namespace SolreTra.Tools.Switchboard
{
  /// <summary>
  /// This type is derived by an external assembly that extends the switchboard
  /// with an additional data source adapter.
  /// </summary>
  public abstract class Adapter : IDisposable
  {
    /// <summary>
    /// Create an instance.
    /// </summary>
    protected Adapter()
    {
    }

    /// <summary>
    /// Create an instance with the specified logger factory.
    /// </summary>
    /// <param name="loggerFactory">The logger factory to use.</param>
    protected Adapter(ILoggerFactory loggerFactory)
    {
      // The property initializer has already set Log to NullLogger; this replaces it. GetType()
      // gives the concrete derived type, so the log category names the actual adapter rather than
      // Adapter. A null factory throws here.
      Log = loggerFactory.CreateLogger(GetType().FullName);
    }

    /// <summary>
    /// The logger instance to write diagnostic traces to.
    /// </summary>
    protected ILogger Log { get; set; } = NullLogger.Instance;

    /// <summary>
    /// Invoked to validate the configuration.
    /// </summary>
    /// <param name="cancellationToken">Used to propagate notification that the validation should be cancelled.</param>
    /// <returns>A task representing the validation.</returns>
    public virtual Task Validate(CancellationToken cancellationToken)
    {
      // Adapters with nothing to check pass validation at once.
      return Task.CompletedTask;
    }

    /// <summary>
    /// Create a new scope for the logger.
    /// </summary>
    /// <param name="scope">Defines the fields to supply during the scope.</param>
    /// <returns>The scope object to dispose to exit the scope.</returns>
    protected internal IDisposable BeginLogScope(IDictionary<string, object> scope)
      => Log.BeginScope(scope);

    /// <summary>
    /// Invoked to post pipeline step definitions after this type has been constructed.
    /// </summary>
    /// <param name="bus">The bus to post to.</param>
    protected internal virtual void PostHandlers(Bus bus)
      => bus.RegisterAssembly(GetType().Assembly);

    /// <summary>
    /// Dispose managed resources.
    /// </summary>
    /// <param name="disposeManaged">True to dispose managed objects.</param>
    protected virtual void Dispose(bool disposeManaged)
    {
    }

    /// <summary>
    /// Dispose managed resources as soon as possible.
    /// </summary>
    public void Dispose()
    {
      // Passing true marks an explicit call, so overrides may also release managed objects.
      Dispose(true);
      // Stops the runtime from running a finalizer for this object, so a derived type that
      // declares one skips it once disposed.
      GC.SuppressFinalize(this);
    }
  }
}
