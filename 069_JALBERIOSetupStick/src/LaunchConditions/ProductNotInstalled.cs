/*
 * Launch condition that is met when no installed product carries the given name. The lookup itself
 * is done by MsiInstalledProducts, and the result is logged either way. On failure, the product
 * name is put into the ProductNeedsToBeRemoved resource text.
 */
using JALBERIO.Setup.Stick.Properties;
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
            get
            {
                return string.Format(Resources.ProductNeedsToBeRemoved, productName);
            }
        }

        protected override bool DetermineIfConditionIsMet()
        {
            // A true result means the product is present, which makes the condition fail.
            if (MsiInstalledProducts.IsProductNameInstalled(productName))
            {
                log.LogMessage("Product: '" + productName + "' detected");
                return false;
            }
            else
            {
                log.LogMessage("Product: '" + productName + "' not detected");
                return true;
            }
        }
    }
}
