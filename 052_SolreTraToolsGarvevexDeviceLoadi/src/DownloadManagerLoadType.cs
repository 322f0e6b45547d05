/*
 * Names the load types as unsigned 32-bit codes 1 to 7, so a default value of 0 matches none of
 * them.
 */
namespace SolreTra.Tools.Garvevex.DeviceLoading.DownloadManagerTransfers
{
    public enum DownloadManagerLoadType : uint
    {
        LegacyBootCode = 1,
        LegacyMainCodeAndDeleteApplication = 2,
        LegacyObjects = 3,
        LegacyMainCode = 4,
        Upload = 5,
        LegacyRadioCode = 6,
        BackgroundDownload = 7
    }
}
