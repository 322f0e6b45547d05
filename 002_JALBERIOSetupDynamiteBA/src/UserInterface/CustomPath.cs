/*
 * Marker view data. A tab containing it adds the PDIR upgrade parameter.
 */
namespace JALBERIO.Setup.DynamiteBA.UserInterface
{
    public class CustomPath : IViewData
    {
        public CustomPath() { }
    }
}
