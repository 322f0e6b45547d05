/*
 * Base class for the bundle's user interface, built on the WiX BootstrapperApplication. Run logs
 * the launch state and records whether the engine is resuming after a reboot. It then derives the
 * starting sequence from the command's action, picks a client type from the display mode and calls
 * Engine.Detect. The engine then raises DetectRelatedBundle, which passes related bundles to
 * subclasses or refines the sequence, and finally DetectComplete, which runs the subclass's Loaded
 * on a new thread.
 */
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;
using JALBERIO.Setup.Stick.WiX;
using System.Threading;

namespace JALBERIO.Setup.Stick.Engines
{
    public abstract class BootstrapperProgram : BootstrapperApplication
    {
        protected SequenceType sequence;
        protected ClientType clientType;
        protected ILog logger;
        protected bool ResumingInstall;

        public BootstrapperProgram()
            : base()
        {
            // The handlers are attached here, but they use logger, which Run creates; they only
            // fire after Engine.Detect is called at the end of Run.
            DetectRelatedBundle += BootstrapperProgram_DetectRelatedBundle;
            DetectComplete += BootstrapperProgram_DetectComplete;
        }

        protected abstract void FoundInstalledBundle();
        protected abstract void FoundBaseBundleForAddon(IBundle baseBundle);
        protected abstract void FoundAddonBundle(IBundle addonBundle);
        protected abstract void Loaded();
        /// <summary>
        /// While resuming after a reboot this reports false whatever the engine says; otherwise it
        /// is true only when the numeric WixBundleInstalled equals 1.
        /// </summary>
        protected bool IsInstalled
        {
            get
            {
                if (ResumingInstall)
                {
                    return false;
                }
                else
                {
                    return Engine.NumericVariables["WixBundleInstalled"] == 1;
                }
            }
        }

        protected bool IsSilent
        {
            get
            {
                // Passive counts as silent here, like Embedded and None, although DetermineClient
                // keeps Passive as its own client type.
                return this.Command.Display != Display.Full;
            }
        }

        protected override void Run()
        {
            logger = new EngineLog(this);

            logger.LogEngineVariable("WixBundleInstalled");
            logger.LogMessage("LaunchAction: " + Command.Action);
            logger.LogMessage("Command.Resume: " + Command.Resume);

            // This must come before the sequence is computed, because IsInstalled reads
            // ResumingInstall.
            if (Command.Resume == ResumeType.Reboot)
            {
                ResumingInstall = true;
                Engine.StringVariables["Resuming"] = true.ToString();
            }
            logger.LogMessage("Resuming install: " + ResumingInstall.ToString());

            this.sequence = Command.Action.ConvertToSequenceType(this.IsInstalled, ResumingInstall);
            logger.LogProperty(this, x => x.sequence);

            this.DetermineClient();

            Engine.Detect();
        }

        private void DetermineClient()
        {
            logger.LogProperty(this, x => x.Command.Display);

            switch (this.Command.Display)
            {
                case Display.Embedded:
                case Display.None:
                    this.clientType = ClientType.Silent;
                    break;
                case Display.Passive:
                    this.clientType = ClientType.Passive;
                    break;
                default:
                    this.clientType = ClientType.Full;
                    break;
            }

            // The lambda body is a method call, so EngineLog logs this value under the name
            // "GetName".
            logger.LogProperty(this, x => ClientType.GetName(typeof(ClientType), this.clientType));
        }


        void BootstrapperProgram_DetectRelatedBundle(object sender, DetectRelatedBundleEventArgs e)
        {
            logger.LogProperty(e, x => x.RelationType);
            logger.LogProperty(e, x => x.Operation);
            logger.LogProperty(e, x => x.BundleTag);

            // Dependent and Addon bundles are passed on with no package list, so their
            // TotalInstalledSize is 0. Every other relation type updates sequence from the
            // detected operation and then reports an installed bundle.
            if (e.RelationType == RelationType.Dependent)
            {
                FoundBaseBundleForAddon(new Bundle(e.BundleTag, e.Version, null));
            }
            else if (e.RelationType == RelationType.Addon)
            {
                FoundAddonBundle(new Bundle(e.BundleTag, e.Version, null));
            }
            else
            {
                this.sequence = e.Operation.ConvertToSequenceType(this.sequence, true, ResumingInstall);
                FoundInstalledBundle();
            }
        }

        void BootstrapperProgram_DetectComplete(object sender, DetectCompleteEventArgs e)
        {
            // Loaded runs on its own single-threaded apartment thread. Start returns at once, so
            // the engine's callback does not wait for Loaded to finish.
            Thread thread = new Thread(new ThreadStart(() =>
            {
                logger.LogProperty(this, x => x.sequence);
                Loaded();
            }));

            thread.SetApartmentState(ApartmentState.STA);
            thread.Start();
        }
    }
}
