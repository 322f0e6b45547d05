using System.Threading;
using System.Threading.Tasks;

namespace SolreTra.Tools.Switchboard;

/// <summary>
/// Contract for all Executor objects
/// </summary>
/// <typeparam name="TResult"></typeparam>
public interface IExecutor<TResult>
{
    /// <summary>
    /// Execute the task, including any interactions required for the task to be successfully completed
    /// </summary>
    /// <param name="cancellationToken"></param>
    /// <returns></returns>
    Task<TResult> Execute(CancellationToken cancellationToken);
}
