/*
 * Marker view data. A tab containing it adds the SITENAME upgrade parameter.
 */
namespace JALBERIO.Setup.DynamiteBA.UserInterface
{
    public class CustomSite : IViewData
    {
        public CustomSite() { }
    }
}
