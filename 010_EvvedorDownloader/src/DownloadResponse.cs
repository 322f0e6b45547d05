/*
 * Pairs a product update status code with a typed response payload.
 */
using Evvedor.Ui.Common;

namespace Evvedor.Downloader
{
    public class DownloadResponse<T>
    {
        public ProductUpdateResponseCode StatusCode { get; set; }

        public T ResponseContent { get; set; }
    }
}
