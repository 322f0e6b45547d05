/*
 * Holds a file name and its 18-digit timestamp; NameNoTimestamp replaces those digits with a
 * marker so different versions of a file can be compared by name.
 */
namespace PackageImporter
{
    public class PackageNameParts
    {
        public bool Success { get; set; }
        public string Name { get; set; }
        public long Timestamp { get; set; }

        public string NameNoTimestamp(string replacer)
        {
            return Name.Replace(Timestamp.ToString(), replacer);
        }
    }
}
