/*
 * Tests that Bus picks a request handler by the adapter it was built with. Where handlers exist
 * for an adapter type and for its base type, the one for the more derived adapter wins. A request
 * may be submitted only once and needs some handler. A generic handler whose type constraint the
 * request's type argument does not meet is passed over in favour of a closed handler.
 */
using System;
using System.Threading;
using System.Threading.Tasks;
using SolreTra.Tools.Switchboard;
using Xunit;

namespace SolreTra.Tools.Switchboard.Tests
{
    public class TransportAdapter : Adapter { }

    /// <summary>
    /// Derives from TransportAdapter, so on a secure bus both Ping handlers could apply.
    /// </summary>
    public class SecureTransportAdapter : TransportAdapter { }

    public class Ping : Request<string>
    {
        public string Text { get; set; }
    }

    /// <summary>
    /// No handler exists for this request, so submitting it fails.
    /// </summary>
    public class Unhandled : Request<int> { }

    public class PingOverTransport : RequestHandler<TransportAdapter, Ping, string>
    {
        /// <summary>
        /// Work reads the submitted request through Request, so the result shows which handler ran.
        /// </summary>
        protected override Task<string> Work(CancellationToken cancellationToken) => Task.FromResult("transport:" + Request.Text);
    }

    public class PingOverSecureTransport : RequestHandler<SecureTransportAdapter, Ping, string>
    {
        protected override Task<string> Work(CancellationToken cancellationToken) => Task.FromResult("secure:" + Request.Text);
    }

    public class LookupAdapter : Adapter { }

    public class Lookup<T> : Request<T> { }

    /// <summary>
    /// Constrained to value types, so it cannot serve Lookup&lt;string&gt;.
    /// </summary>
    public class LookupValue<T> : RequestHandler<LookupAdapter, Lookup<T>, T> where T : struct
    {
        protected override Task<T> Work(CancellationToken cancellationToken) => Task.FromResult(default(T));
    }

    public class LookupText : RequestHandler<LookupAdapter, Lookup<string>, string>
    {
        protected override Task<string> Work(CancellationToken cancellationToken) => Task.FromResult("text");
    }

    public class BusTests
    {
        [Fact]
        public async Task SubmitRunsTheHandlerForTheClosestAdapter()
        {
            using (var bus = new Bus(new SecureTransportAdapter()))
            {
                // The secure adapter matches both Ping handlers, and the secure one is chosen.
                Assert.Equal("secure:a", await bus.Submit(new Ping { Text = "a" }));
            }
            using (var bus = new Bus(new TransportAdapter()))
            {
                // A plain transport adapter matches only the transport handler.
                Assert.Equal("transport:b", await bus.Submit(new Ping { Text = "b" }));
            }
        }

        [Fact]
        public async Task ARequestIsSubmittedOnlyOnceAndNeedsAHandler()
        {
            using (var bus = new Bus(new TransportAdapter()))
            {
                var ping = new Ping { Text = "x" };
                await bus.Submit(ping);
                // Completed is set once the request is handled.
                Assert.True(ping.Completed);
                // Submitting the same request again throws InvalidOperationException.
                await Assert.ThrowsAsync<InvalidOperationException>(() => bus.Submit(ping));
                // A request with no handler throws NotImplementedException.
                await Assert.ThrowsAsync<NotImplementedException>(() => bus.Submit(new Unhandled()));
            }
        }

        [Fact]
        public async Task AGenericHandlerWhoseConstraintTheRequestMissesIsPassedOver()
        {
            using (var bus = new Bus(new LookupAdapter()))
            {
                // The struct-constrained handler is skipped rather than failing, and LookupText
                // answers.
                Assert.Equal("text", await bus.Submit(new Lookup<string>()));
            }
        }
    }
}
