/*
 * Pairs a data stream with the path it should be written to; both are fixed when the object is
 * constructed.
 */
using System.IO;

namespace PackageImporter
{
    public class Package
    {
        public Stream Stream { get; private set; }
        public string Destination { get; private set; }

        public Package(Stream Stream, string Destination)
        {
            this.Stream = Stream;
            this.Destination = Destination;
        }
    }
}
