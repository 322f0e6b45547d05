/*
 * Picks the strategy for a given pair of setup sequence and client type.
 */
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;
using System.Windows.Threading;
using JALBERIO.Setup.Stick.UI;

namespace JALBERIO.Setup.Stick.Strategies
{
    public interface IStrategyFactory
    {
        IStrategy GetStrategyFor(SequenceType sequence, ClientType clientType);
    }
}
