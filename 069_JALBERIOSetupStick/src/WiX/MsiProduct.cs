/*
 * Record of an installed Windows Installer product (code, name, version and install date), all set
 * by the constructor and read-only afterwards.
 */
using System;

namespace JALBERIO.Setup.Stick.WiX
{
    public class MsiProduct
    {
        public MsiProduct(string Code, string Name, Version Version, DateTime InstallDate)
        {
            this.Code = Code;
            this.Name = Name;
            this.Version = Version;
            this.InstallDate = InstallDate;
        }

        public string Code { get; private set; }
        public string Name { get; private set; }
        public Version Version { get; private set; }
        public DateTime InstallDate { get; private set; }
    }
}
