/*
 * Drives the download wrapper end to end against an HttpListener on loopback. The listener serves
 * a 256 KB byte array in 4096-byte blocks, 15 ms apart, and honours Range headers. The static
 * constructor runs once per run: it reserves a port for the update service, writes it into the app
 * config, puts the queue file in a temp folder and registers protocols. Each test instance starts
 * its own listener on a fresh port, queues and starts an item, then polls the wrapper's list
 * through WaitFor. The hold event gates every block after a range's first, so pause and cancel
 * meet unfinished downloads. Dispose releases the hold and waits for all answers in flight.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using Evvedor.Ui.Common;
using SegmentDownloader.Core;
using Xunit;

namespace Evvedor.Downloader.Tests
{
    /// <summary>
    /// 010's download manager against a slow loopback file server that serves byte ranges.
    /// </summary>
    public class DownloadWrapperTests : IDisposable
    {
        private static readonly string Folder = Path.Combine(Path.GetTempPath(), "evvdl-" + Guid.NewGuid().ToString("N"));
        /// <summary>
        /// The 262144 bytes are each i*7 truncated to 8 bits, so a segment written at the wrong
        /// offset changes the bytes compared at the end.
        /// </summary>
        private readonly byte[] content = Enumerable.Range(0, 256 * 1024).Select(i => (byte)(i * 7)).ToArray();
        /// <summary>
        /// Holds the Range header of each GET, or null for a whole-file GET; answers run on pool
        /// threads, so entries are added under this list's own lock.
        /// </summary>
        private readonly List<string> ranges = new List<string>();
        private readonly HttpListener listener = new HttpListener();
        private readonly string url;
        private readonly DownloadWrapper wrapper = new DownloadWrapper();
        /// <summary>
        /// Counts the requests still being answered, guarded by the listener's monitor; Dispose
        /// waits for it to reach zero.
        /// </summary>
        private int active;
        // While reset, the server sends each range's first block and holds the rest (see HoldUntilPaused).
        private readonly ManualResetEventSlim hold = new ManualResetEventSlim(true);

        /// <summary>
        /// Writes the reserved port into the app configuration file, sets the queue file location
        /// and registers protocols, once for the whole class.
        /// </summary>
        static DownloadWrapperTests()
        {
            // The port stays bound here until the update service stand-in takes it: freed at once, another
            // process binding a port of its own in the meantime could be given it.
            UpdateServicePortHolder.Start();
            // The port is read after Start, because a listener bound to port 0 only has its real
            // port once it is started.
            UpdateServicePort = ((IPEndPoint)UpdateServicePortHolder.LocalEndpoint).Port;
            File.WriteAllText(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile,
                $"<configuration><appSettings><add key=\"JalberioProductUpdateServicePortNumber\" value=\"{UpdateServicePort}\" /></appSettings></configuration>");
            Directory.CreateDirectory(Folder);
            ProductDownloadDb.FilePath = Path.Combine(Folder, "queue.xml");
            DownloadWrapper.RegisterProtocols();
        }

        public DownloadWrapperTests()
        {
            // FreePort frees the port before the listener takes it, so another process could bind
            // it in between.
            var port = FreePort();
            url = $"http://127.0.0.1:{port}/package.zip";
            listener.Prefixes.Add($"http://127.0.0.1:{port}/");
            listener.Start();
            // A background thread does not keep the test process alive while it is blocked in
            // GetContext.
            new Thread(Serve) { IsBackground = true }.Start();
        }

        public void Dispose()
        {
            // Releasing the hold first lets held block loops run on; Stop then makes IsListening
            // false, which ends those loops and Serve's GetContext.
            hold.Set();
            listener.Stop();
            // Monitor.Wait gives up the lock while waiting; each Answer's finally decrements
            // active and pulses, so this returns once every response is closed.
            lock (listener)
                while (active > 0)
                    Monitor.Wait(listener);
            listener.Close();
        }

        [Fact]
        public void DownloadsInSegmentsWithProgress()
        {
            var file = Path.Combine(Folder, "a.zip");
            // Four segments, so four ranged GETs are expected at the end.
            Assert.Equal(ProductUpdateResponseCode.SUCCESS, wrapper.AddDownloadItemToQueue("A", "1.0", "Product A", url, file, 4).StatusCode);
            // The server holds the rest of each range until a progress between the first blocks and the end has been seen.
            hold.Reset();
            Assert.Equal(ProductUpdateResponseCode.SUCCESS, wrapper.StartDownload(Args("A")).StatusCode);

            var progress = new List<double>();
            // Each poll records the progress; the first value above zero sets hold, so the rest of
            // each range streams and the state can reach "Ended".
            var item = WaitFor("A", w => { progress.Add(w.Progress); if (w.Progress > 0) hold.Set(); return w.State == "Ended"; });

            Assert.Equal(content, File.ReadAllBytes(file));
            // 262144 bytes are formatted as "256 KB".
            Assert.Equal("256 KB", item.Transferred);
            Assert.Contains(progress, p => p > 0 && p < 100);
            // Null entries would be whole-file GETs; exactly four ranged GETs means one per
            // segment.
            Assert.Equal(4, ranges.Count(r => r != null));
        }

        [Fact]
        public void PausedDownloadPersistsReloadsAndResumes()
        {
            var file = Path.Combine(Folder, "b.zip");
            wrapper.AddDownloadItemToQueue("B", "1.0", "Product B", url, file, 2);
            // This must follow AddDownloadItemToQueue, because it looks the downloader up in the
            // manager's list. It must precede StartDownload so the hold is in place before any
            // block is served.
            HoldUntilPaused("B");
            wrapper.StartDownload(Args("B"));
            var live = DownloadManager.Instance.Downloads[DownloadManager.Instance.Downloads.FindDownloadItemIndex("B", "1.0")];
            // Each segment has data before the pause, so none is asked again from its start.
            WaitFor("B", w => w.State == "Working" && live.Segments.All(s => s.Transferred > 0));

            Assert.Equal(ProductUpdateResponseCode.SUCCESS, DownloadWrapper.PauseDownload(Args("B")).StatusCode);
            var paused = WaitFor("B", w => w.State == "Paused");
            Assert.True(paused.Progress < 100);

            // Loads queue.xml back from disk, showing that the pause stored the item's state and
            // byte count.
            var reloaded = ProductDownloadDb.LoadDownloadItems().Single(d => (string)d.ExtendedProperties["ProductName"] == "B");
            Assert.Equal(DownloaderState.Paused, reloaded.State);
            Assert.Equal(paused.Transferred, reloaded.Transferred.ToFileSizeFormat());
            // The live downloader is removed, so only the reloaded one writes the file; ranges is
            // cleared, so the check after the resume sees only new requests.
            DownloadManager.Instance.RemoveDownload(live);
            ranges.Clear();
            reloaded.Start();
            reloaded.WaitForConclusion();

            Assert.Equal(DownloaderState.Ended, reloaded.State);
            Assert.Equal(content, File.ReadAllBytes(file));
            // With 2 segments over 262144 bytes, the first segment's full range is 0-131071. Its
            // absence shows that segment went on from its transferred offset.
            Assert.DoesNotContain(ranges, r => r == "bytes=0-131071");
        }

        [Fact]
        public void CancelRemovesTheDownloadAndItsFile()
        {
            var file = Path.Combine(Folder, "c.zip");
            wrapper.AddDownloadItemToQueue("C", "1.0", "Product C", url, file, 2);
            // The hold keeps the download from finishing before the cancel reaches it.
            HoldUntilPaused("C");
            wrapper.StartDownload(Args("C"));
            WaitFor("C", w => w.Progress > 0);

            Assert.Equal(ProductUpdateResponseCode.SUCCESS, DownloadWrapper.CancelDownload(Args("C")).StatusCode);

            // After the cancel, the file, the queue entry and the stored entry are all gone, and a
            // second cancel finds no instance.
            Assert.False(File.Exists(file));
            Assert.DoesNotContain(DownloadWrapper.GetDownloadManagerQueue(url), w => w.BaseProductName == "C");
            Assert.DoesNotContain(ProductDownloadDb.LoadDownloadItems(), d => (string)d.ExtendedProperties["ProductName"] == "C");
            Assert.Equal(ProductUpdateResponseCode.DOWNLOAD_INSTANCE_NOT_FOUND, DownloadWrapper.CancelDownload(Args("C")).StatusCode);
        }

        [Fact]
        public void FailedDownloadIsRetriedThenForcedToFail()
        {
            // The server answers any path other than /package.zip with 404, so this download ends
            // with an error.
            wrapper.AddDownloadItemToQueue("D", "1.0", "Product D", url + ".missing", Path.Combine(Folder, "d.zip"), 2);
            wrapper.StartDownload(Args("D", url + ".missing"));
            WaitFor("D", w => w.State == "EndedWithError");

            double expiry = 0;
            var attempts = 2;
            // Attempts passes in and out by ref; entering at 2 with the third argument true, it
            // comes back as 3 and the failed item is restarted.
            DownloadWrapper.GetDownloadManagerList(ref expiry, ref attempts, true, false, url);
            Assert.Equal(3, attempts);
            // the restart only starts the retried attempt, so its end is waited for before the next list
            DownloadManager.Instance.Downloads[DownloadManager.Instance.Downloads.FindDownloadItemIndex("D", "1.0")].WaitForConclusion();
            var item = WaitFor("D", w => w.State == "EndedWithError");
            // Called again with attempts already at 3, it stays at 3, and the item is reported as
            // ForcedDownloadFail.
            var list = DownloadWrapper.GetDownloadManagerList(ref expiry, ref attempts, true, false, url);

            Assert.Equal(3, attempts);
            Assert.True(list.ResponseContent.Single(w => w.BaseProductName == "D").ForcedDownloadFail.Value);
            Assert.IsType<WebException>(item.LastError);
        }

        [Fact]
        public void ExpiredLinkMovesToTheActiveUrl()
        {
            var updates = Path.Combine(Folder, "updates.json");
            // The update service reads this file, which maps product E version 1.0 to the working
            // url.
            File.WriteAllText(updates, $"[{{\"baseProductName\":\"E\",\"availableUpdates\":[{{\"updateVersion\":\"1.0\",\"downloadUrl\":\"{url}\"}}]}}]");
            var expired = url + ".expired";
            wrapper.AddDownloadItemToQueue("E", "1.0", "Product E", expired, Path.Combine(Folder, "e.zip"), 2);
            wrapper.StartDownload(Args("E", expired));
            WaitFor("E", w => w.State == "EndedWithError");
            // The holder is stopped only just before the service starts, so the reserved port is
            // free for as short a time as possible.
            using (var service = new ProductUpdateService.ProductUpdateServer(updates, UpdateServicePort))
            {
                UpdateServicePortHolder.Stop();
                service.Start();

                var link = expired;
                // UrlExists replaces link through ref with the url that the service reports for E
                // 1.0.
                Assert.True(Utility.UrlExists(ref link, "E", "1.0", null));
                Assert.Equal(url, link);
                // Moves the queued item to the new url, and the item then downloads from it to
                // "Ended".
                Assert.Equal(ProductUpdateResponseCode.SUCCESS, Utility.UpdateNewUrl("E", "1.0", null, false));
                Assert.Equal(url, WaitFor("E", w => w.State == "Ended").ResourceFileUrl);
                // Called again with link already at the active url, UrlExists reports false.
                Assert.False(Utility.UrlExists(ref link, "E", "1.0", null));
            }
            Assert.Equal(content, File.ReadAllBytes(Path.Combine(Folder, "e.zip")));
        }

        private static int UpdateServicePort { get; }

        /// <summary>
        /// Bound to port 0 on loopback; started in the static constructor and stopped only when the
        /// update service takes its port.
        /// </summary>
        private static readonly TcpListener UpdateServicePortHolder = new TcpListener(IPAddress.Loopback, 0);

        /// <summary>
        /// Binding port 0 lets the OS choose a free port, which is read and then released for the
        /// caller.
        /// </summary>
        private static int FreePort()
        {
            var probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            var port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
            return port;
        }

        private DownloadEventArgs Args(string product, string packageUrl = null)
        {
            // The version is always "1.0", matching what each test queues.
            return new DownloadEventArgs { BaseProductName = product, BaseProductVersion = "1.0", PackageCdnUrl = packageUrl ?? url };
        }

        /// <summary>
        /// The download of the product gets only the first block of each range until it is paused (or cancelled), so
        /// the pause meets it unfinished however late the test gets to it.
        /// </summary>
        private void HoldUntilPaused(string product)
        {
            // The handler sets hold once the downloader enters Pausing, so the pause itself lets
            // the held ranges finish.
            var downloader = DownloadManager.Instance.Downloads[DownloadManager.Instance.Downloads.FindDownloadItemIndex(product, "1.0")];
            downloader.StateChanged += (s, e) => { if (downloader.State == DownloaderState.Pausing) hold.Set(); };
            hold.Reset();
        }

        private static DownloadWrapper WaitFor(string product, Func<DownloadWrapper, bool> condition)
        {
            // At most 1000 polls with 10 ms sleeps, about 10 seconds plus listing time, before the
            // TimeoutException.
            for (var i = 0; i < 1000; i++)
            {
                double expiry = 0;
                var attempts = 0;
                // Single throws if the product is missing from the list or appears twice.
                var item = DownloadWrapper.GetDownloadManagerList(ref expiry, ref attempts, false, false, null)
                    .ResponseContent.Single(w => w.BaseProductName == product);
                if (condition(item)) return item;
                Thread.Sleep(10);
            }
            throw new TimeoutException(product);
        }

        private void Serve()
        {
            // Stop makes IsListening false and makes the pending GetContext throw, which ends this
            // loop.
            while (listener.IsListening)
            {
                HttpListenerContext context;
                try
                {
                    context = listener.GetContext();
                }
                catch (Exception)
                {
                    return;
                }
                // Counted before queuing, so Dispose cannot see zero while an accepted request is
                // still waiting for a pool thread.
                lock (listener) active++;
                ThreadPool.QueueUserWorkItem(_ => Answer(context));
            }
        }

        private void Answer(HttpListenerContext context)
        {
            var response = context.Response;
            try
            {
                // inside the try: on a context that the listener's stop closed it throws, and the finally must still count it done
                response.KeepAlive = false;
                // Any other path, such as the ".missing" or ".expired" urls, gets 404.
                if (context.Request.Url.AbsolutePath != "/package.zip")
                {
                    response.StatusCode = 404;
                    return;
                }
                response.AddHeader("Accept-Ranges", "bytes");
                long from = 0, to = content.Length - 1;
                var range = context.Request.Headers["Range"];
                if (context.Request.HttpMethod == "GET")
                    lock (ranges) ranges.Add(range);
                if (range != null)
                {
                    // Skips the 6-character "bytes=" prefix. For "bytes=131072-262143", from is
                    // 131072 and to is 262143; an empty upper bound, as in "bytes=100-", keeps to
                    // at the last byte.
                    var bounds = range.Substring(6).Split('-');
                    from = long.Parse(bounds[0]);
                    if (bounds[1].Length > 0) to = long.Parse(bounds[1]);
                    response.StatusCode = 206;
                    response.AddHeader("Content-Range", $"bytes {from}-{to}/{content.Length}");
                }
                // For 131072-262143 the length is 262143 - 131072 + 1 = 131072 bytes.
                response.ContentLength64 = to - from + 1;
                if (context.Request.HttpMethod == "HEAD") return;
                // Each pass writes one 4096-byte block; the loop stops early once the listener
                // stops.
                for (var position = from; position <= to && listener.IsListening; position += 4096)
                {
                    // A range's first block is always sent; later blocks wait on hold.
                    if (position > from) hold.Wait();
                    // Math.Min trims the last block to the bytes left: for 0-5000 it writes 4096
                    // bytes, then 905.
                    response.OutputStream.Write(content, (int)position, (int)Math.Min(4096, to - position + 1));
                    response.OutputStream.Flush();
                    // The 15 ms per block slows the transfer so that progress between 0 and 100
                    // can be seen.
                    Thread.Sleep(15);
                }
            }
            catch (Exception)
            {
            }
            finally
            {
                // Close can throw once the listener has stopped; the exception is dropped so the
                // count below is always updated.
                try { response.Close(); } catch (Exception) { }
                lock (listener)
                {
                    active--;
                    // Wakes Dispose so it checks active again.
                    Monitor.PulseAll(listener);
                }
            }
        }
    }
}
