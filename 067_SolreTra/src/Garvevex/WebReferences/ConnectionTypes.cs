using System;
using System.Threading;
using SolreTra.GarvevexIII.Security;

namespace SolreTra.Garvevex.WebReferences
{
    /// <summary>The outcome of checking a server certificate.</summary>
    public enum GarvevexCertVerificationStatus
    {
        Undetermined,
        Trusted,
        NotVerified,
        SelfSigned,
        HostnameMismatch,
        IncompleteChain,
        OutsideValidityPeriod,
        Revoked,
        CRLNotFound,
    }

    /// <summary>Gives the URI a request goes to instead of the one in the event arguments.</summary>
    public delegate Uri OverrideConnectionBehaviorDelegate(object sender, OverrideConnectionBehaviorEventArgs e);

    /// <summary>
    /// The server's clock as this client sees it: once set from a server time stamp it runs on
    /// from there with the local clock.
    /// </summary>
    public class InternalClock
    {
        private TimeSpan offset = TimeSpan.Zero;

        public DateTime CurrentTime
        {
            get { return DateTime.UtcNow + offset; }
            set { offset = value - DateTime.UtcNow; }
        }
    }

    /// <summary>A client that sends the login result with its calls.</summary>
    public interface ILoginRequired
    {
        LoginResult LoginResult { get; set; }

        string ClientIPAddress { get; set; }
    }

    /// <summary>
    /// An IAsyncResult that is completed by the code that does the work, with an exception when
    /// the work failed; EndInvoke waits and rethrows that exception.
    /// </summary>
    public class AsyncResultNoResult : IAsyncResult
    {
        private readonly AsyncCallback callback;
        private readonly object state;
        private readonly ManualResetEvent done = new ManualResetEvent(false);
        private int completed;
        private bool completedSynchronously;
        private Exception exception;

        public AsyncResultNoResult(AsyncCallback callback, object state)
        {
            this.callback = callback;
            this.state = state;
        }

        public object AsyncState => state;

        public WaitHandle AsyncWaitHandle => done;

        public bool CompletedSynchronously => completedSynchronously;

        public bool IsCompleted => Thread.VolatileRead(ref completed) != 0;

        /// <summary>Completes the operation once; a second completion throws.</summary>
        public void SetAsCompleted(Exception exception, bool completedSynchronously)
        {
            if (Interlocked.Exchange(ref completed, 1) != 0)
            {
                throw new InvalidOperationException("The operation has already completed.");
            }

            this.exception = exception;
            this.completedSynchronously = completedSynchronously;
            done.Set();
            callback?.Invoke(this);
        }

        public void EndInvoke()
        {
            done.WaitOne();
            if (exception != null)
            {
                throw exception;
            }
        }
    }

    /// <summary>An AsyncResultNoResult that also carries the result of the work.</summary>
    public class AsyncResult<TResult> : AsyncResultNoResult
    {
        private TResult result;

        public AsyncResult(AsyncCallback callback, object state) : base(callback, state)
        {
        }

        public void SetAsCompleted(TResult result, bool completedSynchronously)
        {
            this.result = result;
            SetAsCompleted((Exception)null, completedSynchronously);
        }

        public new TResult EndInvoke()
        {
            base.EndInvoke();
            return result;
        }
    }
}
