using System;
using System.Threading;
using Microsoft.Extensions.Logging;

namespace SolreTra.Tools.Switchboard
{
    /// <summary>
    /// Base Request object that must be used to indicate work to be completed
    /// </summary>
    /// <remarks>
    /// Requests can only be submitted via a Bus one time (by design)
    /// </remarks>
    /// <typeparam name="T">Return type of the Request</typeparam>
    public abstract class Request<T>
    {
        /// <summary>
        /// Validate that this request is able to be executed by the Adapter
        /// </summary>
        /// <param name="log"></param>
        /// <remarks>
        /// If the request is not <b>immediately</b> able to execute due to a fundamental reason 
        ///   (incomplete or invalid information) an exception should be raised immediately,
        ///   otherwise the Request handler will be responsible for whatever steps are required
        ///   to complete the execution - this includes waiting or retrying on external conditions
        ///   or rate limiting the execution rate.
        /// If validation fails, the Request should raise an Exception containing enough detail that
        ///   the user (or User Interface) can understand what is missing and what steps need to be
        ///   taken to correct the problem.
        /// Validation happens at runtime and should happen <b>before</b> the Request is submitted to 
        ///   the Bus.
        /// </remarks>
        /// <exception cref="InvalidOperationException"></exception>
        /// <exception cref="ArgumentNullException"></exception>
        public virtual void Validate(ILogger log) { }

        /// <summary>
        /// Indicates if the request has finished being executed
        /// </summary>
        /// <remarks>
        /// This flag is used to indicate whether <b>all</b> processing has completed, not just when
        ///   control returns back to the submitter of the request.  For example, a 'SaveRequest' of 
        ///   an Entity Item might return after the evaluation has begun so the caller doesn't have to
        ///   wait for completion and can move on.  The application code could revisit that Entity Item
        ///   and use the 'Completed' flag to know whether the processing has completed.
        /// </remarks>
        public bool Completed => _Completed;
            /// <summary>
            /// Volatile so a thread polling Completed sees the write made by the submitting flow.
            /// </summary>
            private volatile bool _Completed;
             /// <summary>
             /// Called only by the Bus in its finally block, after the handler's task ends in any
             /// way.
             /// </summary>
             internal void Complete()
            {
                // Never reset, so once a request completes it stays completed.
                _Completed = true;
            }

        /// <summary>
        /// Mark this request as submitted and throw an exception if it was submitted before
        /// </summary>
        /// <exception cref="InvalidOperationException"></exception>
        internal void Capture()
        {
            // Test and Mark submitted at the same time
            if (Interlocked.Exchange(ref _Submitted, 1) == 1)
                throw new InvalidOperationException("Requests can only be submitted one time to a Bus");
        }

        /// <summary>
        /// True if the request was submitted to a bus (which means it can't be modified)
        /// </summary>
        protected internal bool Submitted => _Submitted == 1;
            /// <summary>
            /// An int rather than a bool because Interlocked.Exchange needs it; Capture's exchange
            /// is the only place it is set, and it never returns to 0.
            /// </summary>
            private volatile int _Submitted; // 1 if it was ever submitted, anything else if it wasn't

        /// <summary>
        /// Raise an Exception if this request has been submitted already (which means it can't be modified)
        /// </summary>
        /// <exception cref="InvalidOperationException"></exception>
        protected void ThrowIfSubmitted()
        {
            // Derived requests call this from setters so their fields cannot change once a handler
            // may be reading them.
            if (Submitted)
                throw new InvalidOperationException("Request was already submitted");
        }
    }
}
