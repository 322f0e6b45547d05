// Stand-in for SegmentDownloader.Core, the segmented download engine that 010 (Evvedor.Downloader) drives
// and that no package registry serves. It asks the server for the file's size and range support, splits the
// file into segments and fetches each in its own thread with HttpWebRequest ranges into one pre-sized local
// file; Pause stops the segments where they are and Start goes on from there.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using System.Linq;
using System.Net;
using System.Threading;

namespace SegmentDownloader.Core
{
    /// <summary>
    /// Start runs Run on one background thread. When no RemoteFileInfo is held, Run calls Prepare,
    /// which sends a HEAD request, cuts the file into equal segments and sizes the local file; the
    /// last segment takes the remainder, so 10 bytes in 3 give 0-2, 3-5 and 6-9. Each unfinished
    /// segment then gets its own thread writing at its CurrentPosition into the shared file, and
    /// without range support every segment restarts at its start. Pause sets stopRequested and
    /// joins the worker. Once its segment threads finish, Run sets Paused if a stop was asked, else
    /// EndedWithError on the first collected error, else Ended.
    /// </summary>
    public enum DownloaderState
    {
        NeedToPrepare,
        Preparing,
        WaitingForReconnect,
        Prepared,
        Working,
        Pausing,
        Paused,
        Ended,
        EndedWithError
    }

    public class ResourceLocation
    {
        public string URL { get; set; }

        public static ResourceLocation FromURL(string url)
        {
            return new ResourceLocation { URL = url };
        }
    }

    public class RemoteFileInfo
    {
        public bool AcceptRanges { get; set; }
        public long FileSize { get; set; }
        public string MimeType { get; set; }
    }

    public class Segment
    {
        public long StartPosition { get; set; }

        /// <summary>Last byte of the segment; -1 when the file size is unknown (read to the end).</summary>
        public long EndPosition { get; set; }

        public long CurrentPosition { get; set; }

        public long Transferred => CurrentPosition - StartPosition;
    }

    /// <summary>
    /// The schemes a download may use; a scheme that is not registered fails the download. A scheme other
    /// than http is fetched over https.
    /// </summary>
    public static class ProtocolProviderFactory
    {
        private static readonly HashSet<string> Schemes = new HashSet<string>(StringComparer.OrdinalIgnoreCase);

        public static IWebProxy Proxy { get; set; }

        public static void RegisterProtocolHandler(string prefix)
        {
            lock (Schemes) Schemes.Add(prefix);
        }

        internal static HttpWebRequest CreateRequest(string url)
        {
            var uri = new Uri(url);
            lock (Schemes)
                if (!Schemes.Contains(uri.Scheme))
                    throw new NotSupportedException("No protocol handler for " + uri.Scheme);
            if (uri.Scheme != Uri.UriSchemeHttp && uri.Scheme != Uri.UriSchemeHttps)
                uri = new UriBuilder(uri) { Scheme = Uri.UriSchemeHttps, Port = uri.IsDefaultPort ? -1 : uri.Port }.Uri;
            var request = (HttpWebRequest)WebRequest.Create(uri);
            if (Proxy != null) request.Proxy = Proxy;
            return request;
        }
    }

    public class Downloader
    {
        private readonly object sync = new object();
        private Thread worker;
        private volatile bool stopRequested;
        private DateTime startTime;
        private long transferredAtStart;

        public Downloader(ResourceLocation location, string localFile, int requestedSegments)
            : this(location, localFile, requestedSegments, null, new List<Segment>(), DownloaderState.NeedToPrepare)
        {
        }

        /// <summary>A download restored with the segments it had reached.</summary>
        public Downloader(ResourceLocation location, string localFile, int requestedSegments, RemoteFileInfo info,
            List<Segment> segments, DownloaderState state)
        {
            ResourceLocation = location;
            LocalFile = localFile;
            RequestedSegments = requestedSegments;
            RemoteFileInfo = info;
            Segments = segments;
            State = state;
        }

        public event EventHandler StateChanged;

        public ResourceLocation ResourceLocation { get; }
        public string LocalFile { get; }
        public int RequestedSegments { get; }
        public RemoteFileInfo RemoteFileInfo { get; private set; }
        public List<Segment> Segments { get; }
        public DownloaderState State { get; private set; }
        public Exception LastError { get; private set; }
        public Dictionary<string, object> ExtendedProperties { get; } = new Dictionary<string, object>();

        public long FileSize => RemoteFileInfo?.FileSize ?? 0;
        public long Transferred => Segments.Sum(s => s.Transferred);
        public double Progress => FileSize > 0 ? Transferred * 100.0 / FileSize : 0;

        public double Rate
        {
            get
            {
                var seconds = (DateTime.Now - startTime).TotalSeconds;
                return State == DownloaderState.Working && seconds > 0 ? (Transferred - transferredAtStart) / seconds : 0;
            }
        }

        public TimeSpan Left => Rate > 0 ? TimeSpan.FromSeconds((FileSize - Transferred) / Rate) : TimeSpan.Zero;

        public void Start()
        {
            lock (sync)
            {
                if (worker != null && worker.IsAlive) return;
                stopRequested = false;
                worker = new Thread(Run) { IsBackground = true };
                worker.Start();
            }
        }

        public void Pause()
        {
            Thread running;
            lock (sync)
            {
                running = worker;
                if (running == null || !running.IsAlive) return;
                stopRequested = true;
                SetState(DownloaderState.Pausing);
            }
            if (running != Thread.CurrentThread) running.Join();
        }

        public void WaitForConclusion()
        {
            worker?.Join();
        }

        private void Run()
        {
            try
            {
                if (RemoteFileInfo == null) Prepare();
                if (!RemoteFileInfo.AcceptRanges)
                    foreach (var segment in Segments) segment.CurrentPosition = segment.StartPosition;
                startTime = DateTime.Now;
                transferredAtStart = Transferred;
                SetState(DownloaderState.Working);
                var errors = new List<Exception>();
                var threads = Segments.Where(s => s.EndPosition < 0 || s.CurrentPosition <= s.EndPosition)
                    .Select(s => new Thread(() => Fetch(s, errors)) { IsBackground = true }).ToList();
                threads.ForEach(t => t.Start());
                threads.ForEach(t => t.Join());
                if (stopRequested)
                {
                    SetState(DownloaderState.Paused);
                    return;
                }
                if (errors.Count > 0) throw errors[0];
                if (RemoteFileInfo.FileSize <= 0) RemoteFileInfo.FileSize = Transferred;
                SetState(DownloaderState.Ended);
            }
            catch (Exception e)
            {
                LastError = e;
                SetState(DownloaderState.EndedWithError);
            }
        }

        private void Prepare()
        {
            SetState(DownloaderState.Preparing);
            var request = ProtocolProviderFactory.CreateRequest(ResourceLocation.URL);
            request.Method = "HEAD";
            using (var response = (HttpWebResponse)request.GetResponse())
            {
                var info = new RemoteFileInfo
                {
                    FileSize = response.ContentLength,
                    MimeType = response.ContentType,
                    AcceptRanges = string.Equals(response.Headers[HttpResponseHeader.AcceptRanges], "bytes", StringComparison.OrdinalIgnoreCase)
                };
                var count = info.AcceptRanges && info.FileSize > 0 ? Math.Max(1, Math.Min(RequestedSegments, (int)info.FileSize)) : 1;
                var size = info.FileSize > 0 ? info.FileSize / count : 0;
                for (var i = 0; i < count; i++)
                {
                    var start = i * size;
                    Segments.Add(new Segment
                    {
                        StartPosition = start,
                        CurrentPosition = start,
                        EndPosition = info.FileSize <= 0 ? -1 : i == count - 1 ? info.FileSize - 1 : start + size - 1
                    });
                }
                using (var file = new FileStream(LocalFile, FileMode.Create, FileAccess.Write))
                    file.SetLength(Math.Max(info.FileSize, 0));
                RemoteFileInfo = info;
            }
            SetState(DownloaderState.Prepared);
        }

        private void Fetch(Segment segment, List<Exception> errors)
        {
            try
            {
                var request = ProtocolProviderFactory.CreateRequest(ResourceLocation.URL);
                request.ServicePoint.ConnectionLimit = Math.Max(request.ServicePoint.ConnectionLimit, Segments.Count);
                if (segment.EndPosition >= 0) request.AddRange(segment.CurrentPosition, segment.EndPosition);
                using (var response = (HttpWebResponse)request.GetResponse())
                using (var input = response.GetResponseStream())
                using (var file = new FileStream(LocalFile, FileMode.OpenOrCreate, FileAccess.Write, FileShare.ReadWrite))
                {
                    if (segment.CurrentPosition > 0 && response.StatusCode != HttpStatusCode.PartialContent)
                        throw new WebException("The server did not serve the requested range.");
                    file.Position = segment.CurrentPosition;
                    var buffer = new byte[8192];
                    int read;
                    while (!stopRequested && (read = input.Read(buffer, 0, buffer.Length)) > 0)
                    {
                        file.Write(buffer, 0, read);
                        segment.CurrentPosition += read;
                    }
                }
            }
            catch (Exception e)
            {
                lock (errors) errors.Add(e);
            }
        }

        private void SetState(DownloaderState state)
        {
            State = state;
            StateChanged?.Invoke(this, EventArgs.Empty);
        }
    }

    public class DownloadManager
    {
        private readonly List<Downloader> downloads = new List<Downloader>();

        public static DownloadManager Instance { get; } = new DownloadManager();

        public ReadOnlyCollection<Downloader> Downloads
        {
            get { lock (downloads) return downloads.ToList().AsReadOnly(); }
        }

        public Downloader Add(Downloader downloader)
        {
            lock (downloads) downloads.Add(downloader);
            return downloader;
        }

        public void RemoveDownload(Downloader downloader)
        {
            downloader.Pause();
            lock (downloads) downloads.Remove(downloader);
        }

        public void PauseAll()
        {
            foreach (var downloader in Downloads) downloader.Pause();
        }
    }
}
