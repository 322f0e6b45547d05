/*
 * Fails when MsiInstalledProducts reports a product with the given name as installed, and the
 * message asks for its removal. It passes otherwise, and each outcome is logged.
 */
using JALBERIO.Setup.Stick.WiX;

namespace JALBERIO.Setup.Stick.LaunchConditions
{
    public class ProductNotInstalled : LaunchCondition
    {
        string productName;

        public ProductNotInstalled(ILog log, string productName)
            : base(log)
        {
            this.productName = productName;
        }

        public override string ExceptionMessage
        {
            get { return string.Format(Properties.Resources.ProductNeedsToBeRemoved, productName); }
        }

        protected override bool DetermineIfConditionIsMet()
        {
            if (MsiInstalledProducts.IsProductNameInstalled(productName))
            {
                log.LogMessage("Product: '" + productName + "' detected");
                return false;
            }
            else
            {
                log.LogMessage("Product: '" + productName + "' not detected");
            }

            return true;
        }
    }
}
