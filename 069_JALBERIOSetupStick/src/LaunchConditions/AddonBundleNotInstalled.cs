/*
 * Launch condition that is met only when no add-on bundle was passed in; a non-null bundle fails
 * it, logs the bundle's name and yields a message that names the bundle and asks for its removal
 * before setup runs again.
 */
using Props = JALBERIO.Setup.Stick.Properties;

namespace JALBERIO.Setup.Stick.LaunchConditions
{
    public class AddonBundleNotInstalled : LaunchCondition
    {
        private IBundle addonBundle;

        public AddonBundleNotInstalled(ILog log, IBundle addonBundle)
            : base(log)
        {
            this.addonBundle = addonBundle;
        }

        public override string ExceptionMessage
        {
            get
            {
                // Reads addonBundle.Name, so this text can only be built when a bundle was passed.
                return addonBundle.Name + @" " + Props.Resources.Detected + ". " + Props.Resources.RemoveAndRunSetupAgain;
            }
        }

        protected override bool DetermineIfConditionIsMet()
        {
            if (addonBundle != null)
            {
                log.LogMessage(@"Addon bundle '" + addonBundle.Name + @"' detected");
                return false;
            }
            else
            {
                log.LogMessage("No addon bundle detected");
                return true;
            }
        }
    }
}
