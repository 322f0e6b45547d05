/*
 * Transfer kinds are numbered implicitly: FixedFiles is 0 and the default, and None is 3.
 */
namespace SolreTra.Tools.Garvevex.DeviceMessaging
{
    public enum TransferToDeviceType
    {
        FixedFiles,
        BackgroundAndSwitch,
        Netsensor,
        None
    }
}
