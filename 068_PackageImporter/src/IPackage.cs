/*
 * Contract for an item that copies itself to Destination on Import.
 */
namespace PackageImporter
{
    public interface IPackage
    {
        string Destination { get; set; }

        void Import();
    }
}
