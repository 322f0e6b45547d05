/*
 * Describes a bundle by name and version, plus its packages when given. The packages' installed
 * sizes are added up once, in the constructor, into TotalInstalledSize.
 */
using System;
using System.Xml.XPath;

namespace JALBERIO.Setup.Stick.Engines
{
    public class Bundle : IBundle
    {
        public string Name { get; private set; }

        public Version Version { get; private set; }

        public Package[] Packages { get; private set; }

        public long TotalInstalledSize { get; private set; }

        public Bundle(string Name, Version Version, Package[] Packages)
        {
            this.Name = Name;
            this.Version = Version;
            this.Packages = Packages;

            this.TotalInstalledSize = 0;

            // A null package array, as passed for related bundles, leaves the total at 0; sizes
            // 100 and 250 give 350.
            if (Packages != null)
            {
                foreach (var item in Packages)
                {
                    this.TotalInstalledSize = this.TotalInstalledSize + item.InstalledSize;
                }
            }
        }
    }
}
