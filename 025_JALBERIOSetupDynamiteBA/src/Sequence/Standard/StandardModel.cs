using JALBERIO.Setup.Stick;
using JALBERIO.Setup.Stick.Network;
using JALBERIO.Setup.Stick.SQL;
using Microsoft.Win32;
using System;
using System.Collections.Generic;

namespace JALBERIO.Setup.DynamiteBA.Sequence.Standard
{
    /// <summary>
    /// Data for the standard sequence's views: detected SQL instances, IIS sites, network adapters,
    /// environment and install directory.
    /// </summary>
    public class StandardModel
    {
        /// <summary>
        /// A list of the sql instances configured on this machine.
        /// </summary>
        public List<SqlServerInstance> SqlInstances { get; private set; }

        /// <summary>
        /// A list of the IIS sites configured on the local machine.
        /// </summary>
        public string[] Sites { get; private set; }

        public IList<NetworkAdapterModel> NetworkAdapters { get; }

        /// <summary>
        /// Environment information
        /// </summary>
        public IEnvironment Environment { get; private set; }
        public System.IO.DirectoryInfo InstallDirectory { get; private set; }

        /// <summary>
        /// Stores the references it receives as given. Nothing is checked for null here.
        /// </summary>
        public StandardModel(List<SqlServerInstance> SqlInstances, System.IO.DirectoryInfo InstallDirectory, IEnvironment Environment, string[] Sites, IList<NetworkAdapterModel> networkAdapters)
        {
            this.SqlInstances = SqlInstances;
            this.InstallDirectory = InstallDirectory;
            this.Environment = Environment;
            this.Sites = Sites;
            this.NetworkAdapters = networkAdapters;
        }
    }
}
