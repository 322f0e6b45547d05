/*
 * Describes one installable package of the bundle: its identity, display text, permanence,
 * installed size and an install condition string. Every value except IsDownloadable is set by the
 * constructor and read-only afterwards.
 */
namespace JALBERIO.Setup.Stick
{
    public abstract class Package
    {
        public Package(string Id, string DisplayName, string Description, bool IsPermanent, long InstalledSize, string InstallCondition)
        {
            this.Id = Id;
            this.DisplayName = DisplayName;
            this.Description = Description;
            this.IsPermanent = IsPermanent;
            this.InstalledSize = InstalledSize;
            this.InstallCondition = InstallCondition;
        }

        public string Id
        {
            get;
            private set;
        }

        public string DisplayName
        {
            get; private set;
        }

        public string Description
        {
            get;
            private set;
        }

        public bool IsPermanent
        {
            get;
            private set;
        }

        public long InstalledSize
        {
            get;
            private set;
        }

        /// <summary>
        /// The only property with a public setter, so it can be set after construction; it defaults
        /// to false.
        /// </summary>
        public bool IsDownloadable
        {
            get;
            set;
        }

        public string InstallCondition
        {
            get;
            private set;
        }
    }
}
