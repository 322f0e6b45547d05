/*
 * Imports the chosen package file itself by copying Source to Destination, replacing any existing
 * file.
 */
namespace PackageImporter
{
    public class FilePackage : IPackage
    {
        private string Source;

        public string Destination { get; set; }

        public void Import()
        {
            System.IO.File.Copy(Source, Destination, true);
        }

        public FilePackage(string Source)
        {
            this.Source = Source;
        }
    }
}
