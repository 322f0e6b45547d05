/*
 * Wraps one zip archive entry as an importable package; Import extracts that entry to Destination,
 * overwriting any file already there.
 */
using System.IO.Compression;

namespace PackageImporter
{
    public class ArchivePackage : IPackage
    {
        private ZipArchiveEntry Archive;

        public string Destination { get; set; }

        public void Import()
        {
            Archive.ExtractToFile(Destination, true);
        }

        public ArchivePackage(ZipArchiveEntry Archive)
        {
            this.Archive = Archive;
        }
    }
}
