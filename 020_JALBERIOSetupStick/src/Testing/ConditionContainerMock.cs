/*
 * Condition container that returns an empty array for every action, so launch-condition checks
 * have nothing to evaluate.
 */
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;
using JALBERIO.Setup.Stick;

namespace JALBERIO.Setup.Stick.Testing
{
    public class ConditionContainerMock : IConditionContainer
    {
        public LaunchCondition[] GetLaunchConditions(LaunchAction action)
        {
            return new LaunchCondition[0];
        }
    }
}
