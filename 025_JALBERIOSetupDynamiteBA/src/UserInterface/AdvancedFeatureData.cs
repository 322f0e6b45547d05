/*
 * Declares no members; only its type sets it apart as view data.
 */
using JALBERIO.Setup.Stick;
using JALBERIO.Setup.Stick.UI;

namespace JALBERIO.Setup.DynamiteBA.UserInterface
{
    public class AdvancedFeatureData : IViewData
    {
    }
}
