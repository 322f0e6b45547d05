/*
 * Empty IViewData implementation; nothing but its type distinguishes it.
 */
using JALBERIO.Setup.Stick;
using JALBERIO.Setup.Stick.UI;

namespace JALBERIO.Setup.DynamiteBA.UserInterface
{
    public class ThirdPartyCustomPath : IViewData
    {
    }
}
