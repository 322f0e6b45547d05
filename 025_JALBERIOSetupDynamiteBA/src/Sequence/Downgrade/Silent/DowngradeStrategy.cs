/*
 * Handles an attempted downgrade when no UI is shown. Only Load does any work: it disposes the
 * engine and writes the not-supported message to the bundle log. Every other strategy member
 * throws NotSupportedException, so callers must use this type only through Load.
 */
using System;
using JALBERIO.Setup.Stick;
using JALBERIO.Setup.Stick.Strategies;
using JALBERIO.Setup.Stick.UI;
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;

namespace JALBERIO.Setup.DynamiteBA.Sequence.Downgrade.Silent
{
    public class DowngradeStrategy : IStrategy
    {
        private IEngine engine;
        private ILog bundleLog;
        public DowngradeStrategy(IEngine engine, ILog bundleLog)
        {
            this.engine = engine;
            this.bundleLog = bundleLog;
        }

        /// <summary>
        /// This strategy has no launch conditions, so reading this property throws.
        /// </summary>
        public LaunchCondition[] LaunchConditions
        {
            get { throw new NotSupportedException(); }
        }

        public void Cancel()
        {
            throw new NotSupportedException();
        }

        public void Execute()
        {
            throw new NotSupportedException();
        }

        public void Execute(LaunchAction action)
        {
            throw new NotSupportedException();
        }

        public void Load(string[] args = null)
        {
            engine.Dispose();
            bundleLog.LogMessage("Downgrade is not supported. There is a newer version already installed.");
        }
    }
}
