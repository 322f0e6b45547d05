/*
 * Bootstrapper application whose Run does nothing, so an engine used in tests can hold one without
 * starting any setup UI.
 */
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;
using System.Runtime;

namespace JALBERIO.Setup.Stick.Testing
{
    public class BootstrapperApplicationMock : BootstrapperApplication
    {
        protected override void Run()
        {
            // No implementation
        }
    }
}
