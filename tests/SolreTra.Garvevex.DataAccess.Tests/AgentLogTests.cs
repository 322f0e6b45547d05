/*
 * Checks that the sync agent's log writers lose no lines under concurrent use, calling their
 * non-public static methods through reflection from eight threads at once. Each run tags its lines
 * with a fresh GUID and counts the tagged lines in the target file, expecting 8 × 100 = 800.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using Xunit;

namespace SolreTra.Garvevex.DataAccess.Tests
{
    /// <summary>The sync agent's trace and history files, written from several threads at once (the fixture's settings).</summary>
    [Collection("bridge")]
    public class AgentLogTests
    {
        static readonly Type AgentLog = typeof(Configuration).Assembly.GetType("SolreTra.Garvevex.DataAccess.Synchronization.Common.AgentLog");

        /// <summary>
        /// The fixture is taken only so that the bridge, and with it the trace settings, is started
        /// before these tests run.
        /// </summary>
        public AgentLogTests(BridgeFixture fixture)
        {
        }

        /// <summary>Eight threads write 100 lines each through the named method; returns how many of them the file holds.</summary>
        static int LinesKeptFromThreads(string method, string file)
        {
            MethodInfo write = AgentLog.GetMethod(method, BindingFlags.NonPublic | BindingFlags.Static, null, new[] { typeof(string) }, null);
            string tag = Guid.NewGuid().ToString("N");
            // The barrier releases all eight threads together so that their writes overlap as much
            // as possible.
            var start = new Barrier(8);
            var threads = Enumerable.Range(0, 8).Select(t => new Thread(() =>
            {
                start.SignalAndWait();
                for (int i = 0; i < 100; i++)
                    write.Invoke(null, new object[] { tag + "-" + t + "-" + i + "." });
            })).ToArray();
            foreach (var thread in threads) thread.Start();
            foreach (var thread in threads) thread.Join();
            // FileShare.ReadWrite lets the file be read while the log may still hold it open for
            // writing.
            using (var reader = new StreamReader(new FileStream(file, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)))
                return reader.ReadToEnd().Split('\n').Count(line => line.Contains(tag));
        }

        [Fact]
        public void TraceEntriesWrittenAtOnceAreAllKept()
        {
            Assert.Equal(800, LinesKeptFromThreads("WriteError", Configuration.TraceFile));
        }

        [Fact]
        public void HistoryLinesWrittenAtOnceAreAllKept()
        {
            Assert.Equal(800, LinesKeptFromThreads("WriteHistory", Path.Combine(Configuration.TracePath, "HistoryLog.txt")));
        }
    }
}
