/*
 * Extension helpers for a download manager built on SegmentDownloader.Core: they format byte
 * counts, find a downloader by product name and version, read remote file details with null
 * fallbacks, and validate DownloadEventArgs. FindDownloadItemIndex relies on IsParameterEquals to
 * compare each downloader's ExtendedProperties with a name and version dictionary. Those
 * properties must therefore hold exactly the ProductName and ProductVersion keys to match.
 */
using SegmentDownloader.Core;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel.DataAnnotations;
using System.Linq;

namespace Evvedor.Downloader
{
    public static class DownloadHelper
    {
        private const string BFormatPattern = "{0} b";
        private const string KbFormatPattern = "{0:0} KB";
        private const string MbFormatPattern = "{0:0} MB";
        private const string GbFormatPattern = "{0:0} GB";

        /// <summary>
        /// Divides by powers of 1024 and rounds to whole units above bytes. For example, 1536
        /// becomes 1536/1024 = 1.5, which "{0:0}" prints as "2 KB".
        /// </summary>
        public static string ToFileSizeFormat(this long fileSize)
        {
            // Negative sizes are clamped, so they print as "0 b".
            if (fileSize < 0)
            {
                fileSize = 0;
            }
            // < 1 KB
            if (fileSize < 1024)
            {
                return string.Format(BFormatPattern, fileSize);
            }
            // Bigger than a Kilobytes but less than the Megabytes.
            if (fileSize >= 1024 && fileSize < 1048576)
            {
                return string.Format(KbFormatPattern, fileSize / 1024f);
            }
            // Bigger than MegaBytes but less than a Gigabytes.
            if (fileSize >= 1048576 && fileSize < 1073741824)
            {
                return string.Format(MbFormatPattern, fileSize / 1048576f);
            }
            // Bigger than a Gigabytes
            return string.Format(GbFormatPattern, fileSize / 1073741824f);
        }

        public static int FindDownloadItemIndex
            (this ReadOnlyCollection<SegmentDownloader.Core.Downloader> source, string baseProductName, string baseProductVersion)
        {
            if (!source.Any())
            {
                return -1;
            }
            // ToList copies the collection so List.FindIndex can be used, and it returns -1 when
            // no downloader matches.
            return source.ToList()
                .FindIndex(d => d.ExtendedProperties.IsParameterEquals(new Dictionary<string, object>
                {
                    {
                        "ProductName", baseProductName
                    },
                    {
                        "ProductVersion", baseProductVersion
                    }
                }));
        }

        /// <summary>
        /// A null info counts as not accepting ranges.
        /// </summary>
        public static bool GetAccessRanges(this RemoteFileInfo remoteFileInfo)
        {
            return remoteFileInfo != null && remoteFileInfo.AcceptRanges;
        }

        public static string GetMimeType(this RemoteFileInfo remoteFileInfo)
        {
            return remoteFileInfo == null ? string.Empty : remoteFileInfo.MimeType;
        }

        /// <summary>
        /// A null info reports "0 b".
        /// </summary>
        public static string GetFileSize(this RemoteFileInfo remoteFileInfo)
        {
            return (remoteFileInfo == null ? 0 : remoteFileInfo.FileSize).ToFileSizeFormat();
        }

        public static string GetResourceLocation(this ResourceLocation resourceLocation)
        {
            return resourceLocation == null ? string.Empty : resourceLocation.URL;
        }

        /// <summary>
        /// Determines if the parameters of the source dictionary are the same as that of argument dictionary.
        /// All the keys and values of the source dictionary should be equal to keys and values of the argument 
        /// dictionary for the method to return true.
        /// </summary>
        public static bool IsParameterEquals
            (this Dictionary<string, object> sourceDictionary, Dictionary<string, object> dictionaryToCompare)
        {
            // Equal counts, plus every source key being found in the other dictionary, mean the
            // two key sets are identical.
            var count = sourceDictionary.Count;
            if (count != dictionaryToCompare.Count)
            {
                return false;
            }
            var isParameterEqual = true;
            foreach (var param in sourceDictionary)
            {

                if (dictionaryToCompare.TryGetValue(param.Key, out var val))
                {
                    // Values are compared by their ToString text, so 1 and "1" count as equal.
                    if (val.ToString() != param.Value.ToString())
                    {
                        isParameterEqual = false;
                        break;
                    }
                }
                else
                {
                    isParameterEqual = false;
                    break;
                }
            }
            return isParameterEqual;
        }

        /// <summary>
        /// Passing true checks every attribute, so the Url rule runs as well as Required. Failures
        /// go into a newly created validationResults list.
        /// </summary>
        public static bool IsValid(this DownloadEventArgs downloadEventArgs, 
            out List<ValidationResult> validationResults)
        {
            var context = new ValidationContext(downloadEventArgs);
            validationResults = new List<ValidationResult>();
            return Validator.TryValidateObject(downloadEventArgs, context, validationResults, true);
        }
    }
}
