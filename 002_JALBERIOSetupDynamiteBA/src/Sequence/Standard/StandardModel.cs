/*
 * Holds the data the standard sequence works with: SQL Server instances, site names, the
 * environment and the install directory. Each property has a private setter and is assigned only
 * in the constructor, so outside code can read but not replace them. The list and array are stored
 * by reference as passed.
 */
using System.Collections.Generic;
using System.IO;
using JALBERIO.Setup.Stick;
using JALBERIO.Setup.Stick.SQL;

namespace JALBERIO.Setup.DynamiteBA.Sequence.Standard
{
    public class StandardModel
    {
        public List<SqlServerInstance> SqlInstances { get; private set; }

        public string[] Sites { get; private set; }

        public IEnvironment Environment { get; private set; }

        public DirectoryInfo InstallDirectory { get; private set; }

        public StandardModel(List<SqlServerInstance> SqlInstances, DirectoryInfo InstallDirectory, IEnvironment Environment, string[] Sites)
        {
            this.SqlInstances = SqlInstances;
            this.InstallDirectory = InstallDirectory;
            this.Environment = Environment;
            this.Sites = Sites;
        }
    }
}
