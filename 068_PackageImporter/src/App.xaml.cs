using System.Windows;

namespace PackageImporter
{
    /// <summary>
    /// Starts the importer with MainWindow; the package to import comes on the command line.
    /// </summary>
    public partial class App : Application
    {
    }
}
