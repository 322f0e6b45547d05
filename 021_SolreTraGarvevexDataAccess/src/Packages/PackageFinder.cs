using System.Collections.Generic;
using System.IO;

namespace SolreTra.Garvevex.DataAccess.Packages
{
    /// <summary>Finds the package files (*.zip) of a folder.</summary>
    public class PackageFinder
    {
        public virtual ICollection<string> FindPackages(string path)
        {
            return Directory.Exists(path) ? Directory.GetFiles(path, "*.zip") : new string[0];
        }
    }
}
