/*
 * Launch condition that passes only when no addon bundle was given. A non-null bundle fails the
 * check and logs its name, and its failure text joins that name with two resource strings.
 */
namespace JALBERIO.Setup.Stick.LaunchConditions
{
    public class AddonBundleNotInstalled : LaunchCondition
    {
        private IBundle addonBundle;

        public AddonBundleNotInstalled(ILog log, IBundle addonBundle) : base(log)
        {
            this.addonBundle = addonBundle;
        }

        public override string ExceptionMessage => addonBundle.Name + " " + Properties.Resources.Detected + ". " + Properties.Resources.RemoveAndRunSetupAgain;

        protected override bool DetermineIfConditionIsMet()
        {
            if (addonBundle != null)
            {
                log.LogMessage("Addon bundle '" + addonBundle.Name + "' detected");
                return false;
            }

            log.LogMessage("No addon bundle detected");
            return true;
        }
    }
}
