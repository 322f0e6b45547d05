/*
 * Queries Windows Installer for the products installed in every user context and matches them by a
 * product-name prefix.
 */
using Microsoft.Deployment.WindowsInstaller;
using System;
using System.Linq;

namespace JALBERIO.Setup.Stick.WiX
{
    public static class MsiInstalledProducts
    {
        public static bool IsProductNameInstalled(string prodName)
        {
            // StartsWith is case-sensitive, so "Tools" matches "Tools 2" but not "tools 2".
            return
                ProductInstallation.GetProducts(null, null, UserContexts.All).Where(x => x != null)
                                   .Any(x => x.ProductName != null && x.ProductName.StartsWith(prodName));
        }

        /// <summary>
        /// Returns the first matching product in enumeration order, or null when none matches; the
        /// product list is enumerated twice.
        /// </summary>
        public static MsiProduct GetProductInfo(string prodName)
        {
            return
                IsProductNameInstalled(prodName)
                    ? ProductInstallation.GetProducts(null, null, UserContexts.All).Where(x => x != null)
                                         .Where(x => x.ProductName != null && x.ProductName.StartsWith(prodName))
                                         .Select(x => new MsiProduct(x.ProductCode, x.ProductName, x.ProductVersion, x.InstallDate)).First()
                    : null;
        }
    }
}
