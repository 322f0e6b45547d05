/*
 * Saves the download queue as XML and rebuilds downloaders from it. SaveDownloadItems flattens
 * each downloader into a DownloadItem and replaces the whole file. LoadDownloadItems reads the
 * list back and picks each downloader's starting state from what was saved. The file path comes
 * from the ProductDownloadDbPath setting, otherwise a file under local application data.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Serialization;
using Evvedor.Common.Configuration;
using Evvedor.Common.Logging.Impl;
using Evvedor.Ui.Common;
using SegmentDownloader.Core;

namespace Evvedor.Downloader
{
    /// <summary>
    /// The persisted download queue: each download with its product, file, state and how far each segment
    /// got, so a queue left by an earlier run is loaded again and goes on where it stopped.
    /// </summary>
    public static class ProductDownloadDb
    {
        /// <summary>
        /// One serializer is built once and reused. Its type matches the List&lt;DownloadItem&gt;
        /// that LoadDownloadItems casts the result to.
        /// </summary>
        private static readonly XmlSerializer Serializer = new XmlSerializer(typeof(List<DownloadItem>));

        /// <summary>
        /// The path is read at type initialization and can be set later. A path changed between a
        /// save and a load makes the load miss the earlier file.
        /// </summary>
        public static string FilePath { get; set; } = AppSettings.GetStringValue("ProductDownloadDbPath",
            Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Evvedor", "ProductDownloads.xml"));

        public static void SaveDownloadItems(IEnumerable<SegmentDownloader.Core.Downloader> downloads)
        {
            try
            {
                // All items are built before the file is opened. If reading a downloader throws,
                // the old file stays untouched and the error is only logged.
                var items = downloads.Select(d => new DownloadItem
                {
                    ProductName = d.ExtendedProperties["ProductName"].ToString(),
                    ProductVersion = d.ExtendedProperties["ProductVersion"].ToString(),
                    Url = d.ResourceLocation.URL,
                    LocalFile = d.LocalFile,
                    RequestedSegments = d.RequestedSegments,
                    State = d.State,
                    FileSize = d.RemoteFileInfo?.FileSize ?? -1,
                    AcceptRanges = d.RemoteFileInfo?.AcceptRanges ?? false,
                    MimeType = d.RemoteFileInfo?.MimeType,
                    Segments = d.Segments.ToList()
                }).ToList();
                Directory.CreateDirectory(Path.GetDirectoryName(FilePath));
                // FileMode.Create truncates an existing file, so each save replaces the whole
                // queue.
                using (var stream = new FileStream(FilePath, FileMode.Create))
                    Serializer.Serialize(stream, items);
            }
            catch (Exception ex)
            {
                Logger.Instance()?.Error(EventIds.ProductDownloadDb_SaveDownloadItems, ex.Message);
            }
        }

        /// <summary>
        /// A download that was running when its state was saved comes back paused.
        /// </summary>
        public static List<SegmentDownloader.Core.Downloader> LoadDownloadItems()
        {
            // A missing file gives an empty queue. A file that fails to open or parse throws to
            // the caller, and LoadQueue logs that exception.
            if (!File.Exists(FilePath)) return new List<SegmentDownloader.Core.Downloader>();
            List<DownloadItem> items;
            using (var stream = File.OpenRead(FilePath))
                items = (List<DownloadItem>)Serializer.Deserialize(stream);
            return items.Select(i =>
            {
                // Prepared means the size is known and segments were saved. Example: FileSize
                // 1048576 with 4 segments saved as Working comes back Paused with those segments.
                // FileSize -1 comes back NeedToPrepare with no file info and no segments.
                var prepared = i.FileSize >= 0 && i.Segments.Count > 0;
                var state = !prepared ? DownloaderState.NeedToPrepare
                    : i.State == DownloaderState.Ended || i.State == DownloaderState.EndedWithError ? i.State
                    : DownloaderState.Paused;
                var info = prepared ? new RemoteFileInfo { FileSize = i.FileSize, AcceptRanges = i.AcceptRanges, MimeType = i.MimeType } : null;
                var downloader = new SegmentDownloader.Core.Downloader(ResourceLocation.FromURL(i.Url), i.LocalFile,
                    i.RequestedSegments, info, prepared ? i.Segments : new List<Segment>(), state);
                downloader.ExtendedProperties["ProductName"] = i.ProductName;
                downloader.ExtendedProperties["ProductVersion"] = i.ProductVersion;
                return downloader;
            }).ToList();
        }

        /// <summary>
        /// This is the XML shape of one saved download. XmlSerializer relies on its public
        /// parameterless constructor and public settable properties.
        /// </summary>
        public class DownloadItem
        {
            public string ProductName { get; set; }
            public string ProductVersion { get; set; }
            public string Url { get; set; }
            public string LocalFile { get; set; }
            public int RequestedSegments { get; set; }
            public DownloaderState State { get; set; }
            public long FileSize { get; set; }
            public bool AcceptRanges { get; set; }
            public string MimeType { get; set; }
            public List<Segment> Segments { get; set; }
        }
    }
}
