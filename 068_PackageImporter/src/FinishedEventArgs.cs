using System;

namespace PackageImporter
{
    /// <summary>
    /// Provides data for finished events. Takes in the filename of the package that was imported for logging purposes.
    /// </summary>
    [Serializable()]
    public class FinishedEventArgs : EventArgs
    {
        private string packageFileName;

        /// <summary>
        /// Initializes a new instance of this event argument class with the specified package name.
        /// </summary>
        public FinishedEventArgs(string packageFileName)
        {
            // Expects just the file name, not the full path; the import screen shows it and writes
            // it to the log.
            this.packageFileName = packageFileName;
        }


        /// <summary>
        /// Gets the package filename.
        /// </summary>
        public string PackageFileName
        {
            get
            {
                return this.packageFileName;
            }
        }
    }
}
