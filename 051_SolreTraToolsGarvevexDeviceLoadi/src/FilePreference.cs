/*
 * Four levels of how readily a kind of file image is included in a plan.
 */
namespace SolreTra.Tools.Garvevex.DeviceLoading
{
    public enum FilePreference
    {
        Never,
        RequiredOnly,
        UpgradeOnly,
        Always
    }
}
