using System;
using JALBERIO.Setup.Stick;

namespace JALBERIO.Setup.Stick.Testing
{
    public class BundleMock : IBundle
    {
        public BundleMock()
        {
            this.Name = "Bundle Mock";
            this.Version = new Version(1, 2, 3, 4);
            this.Packages = new Package[0];
            this.TotalInstalledSize = 0;
        }

        public BundleMock(String Name, Version Version, Package[] Packages, Int64 TotalInstalledSize)
        {
            this.Name = Name;
            this.Version = Version;
            this.Packages = Packages;
            this.TotalInstalledSize = TotalInstalledSize;
        }

        public string Name { get; private set; }
        public Version Version { get; private set; }
        /// <summary>
        /// Packages is the only property with a public setter, so tests can replace the package
        /// list after construction.
        /// </summary>
        public Package[] Packages { get; set; }
        public Int64 TotalInstalledSize { get; private set; }

    }
}
