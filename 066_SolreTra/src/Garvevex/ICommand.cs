/*
 * Declares a command that yields a TResult, either synchronously through Execute or asynchronously
 * through the BeginExecute and EndExecute pair.
 */
using System;

namespace SolreTra.Garvevex
{
    [CLSCompliant(true)]
    public interface ICommand<TResult>
    {
        IAsyncResult BeginExecute(AsyncCallback callersCallback, object callersState); // asynchronous execution
        TResult EndExecute(IAsyncResult callersContext);                               // asynchronous execution
        TResult Execute();                                                             // synchronous execution
    }
}
