using System;
using System.Xml;
namespace SolreTra.GarvevexIII.Security
{
    /// <summary>
    /// Proxy class for the Archive Interface Service. Ensures correct authentication during web API calls.
    /// </summary>
    public class SecureArchiveInterfaceProxy : SecureWebServiceProtocol
    {
        /// <summary>
        /// Not readonly because Open and Close reassign it. It is a typed copy of proxyClass, so
        /// when one is replaced the other has to be updated with it.
        /// </summary>
        WebReferences.ArchiveInterfaceProxy arch;

        /// <summary>
        /// New constructor for SecureArchiveInterfaceProxy. Default Initial_Catalog="EBI_ARCHIVE".
        /// </summary>
        public SecureArchiveInterfaceProxy()
            : this(string.Empty)
        {
        }

        /// <summary>
        /// New constructor for SecureArchiveInterfaceProxy. Default Initial_Catalog="EBI_ARCHIVE".
        /// </summary>
        /// <param name="hostName">If empty reverts to default TargetHost.</param>
        public SecureArchiveInterfaceProxy(string hostName)
            : base(new WebReferences.ArchiveInterfaceProxy())
        {
            // The parameterless constructor passes an empty string here.
            Hostname = hostName;
            arch = (WebReferences.ArchiveInterfaceProxy)proxyClass;
        }

        /// <summary>
        /// New constructor for SecureArchiveInterfaceProxy.
        /// </summary>
        /// <param name="hostName">If empty reverts to default TargetHost.</param>
        /// <param name="port">The target port.</param>
        public SecureArchiveInterfaceProxy(string hostName, ushort port)
            : this(hostName)
        {
            // Runs after the host constructor body, so the port is applied on top of the proxy and
            // host already set. The ushort type keeps it in the range 0 to 65535.
            Port = port;
        }

        #region Webservice Proxy Members

        /// <summary>
        /// Creates a new Archive based on current configuration /Archive/TargetHost.
        /// </summary>
        /// <returns></returns>
        public ushort CreateArchive()
        {
            AddSoapHeader();
            // AddSoapHeader comes before each proxy call. The ushort methods return the service's
            // status code unchanged.
            return arch.CreateArchive();
        }

        /// <summary>
        /// Attaches to an existing archive based on the current configuration.
        /// </summary>
        /// <returns></returns>
        public ushort OpenArchive()
        {
            AddSoapHeader();
            return arch.OpenArchive();
        }

        /// <summary>
        /// Begins the open archive.
        /// </summary>
        /// <param name="userCallback">The user callback.</param>
        /// <param name="userState">State of the user.</param>
        /// <returns></returns>
        public IAsyncResult BeginOpenArchive(AsyncCallback userCallback, Object userState)
        {
            AddSoapHeader();
            // Headers are added in Begin because that is when the request is sent; EndOpenArchive
            // adds none.
            return arch.BeginOpenArchive(userCallback,userState);
        }

        /// <summary>
        /// Ends the open archive.
        /// </summary>
        /// <param name="userContext">The user context.</param>
        /// <returns></returns>
        public ushort EndOpenArchive(IAsyncResult userContext)
        {
            // Pass the IAsyncResult from BeginOpenArchive on this instance.
            return arch.EndOpenArchive(userContext);
        }

        /// <summary>
        /// Closes connection to current archive.
        /// </summary>
        /// <returns></returns>
        public ushort CloseArchive()
        {
            AddSoapHeader();
            return arch.CloseArchive();
        }

        /// <summary>
        /// Deletes the current archive.
        /// </summary>
        /// <returns></returns>
        public ushort DeleteArchive()
        {
            AddSoapHeader();
            return arch.DeleteArchive();
        }

        /// <summary>
        /// Copies the archive.
        /// </summary>
        /// <param name="CopyArchiveName">Name of the copy archive.</param>
        /// <returns></returns>
        public ushort CopyArchive(string CopyArchiveName)
        {
            AddSoapHeader();
            return arch.CopyArchive(CopyArchiveName);
        }

        /// <summary>
        /// Retriever names of all backups located at [ConfigDir]\BCKUP.
        /// </summary>
        /// <returns></returns>
        public XmlNode RetrieveBackupNames()
        {
            AddSoapHeader();
            return arch.RetrieveBackupNames();
        }

        /// <summary>
        /// Retrieves database or "Archive" names across the system.
        /// </summary>
        /// <returns>A collection of database names.</returns>
        public XmlNode RetrieveArchiveNames()
        {
            AddSoapHeader();
            return arch.RetrieveArchiveNames();
        }

        /// <summary>
        /// Begins the retrieve archive names.
        /// </summary>
        /// <param name="userCallback">The user callback.</param>
        /// <param name="userState">State of the user.</param>
        /// <returns></returns>
        public IAsyncResult BeginRetrieveArchiveNames(AsyncCallback userCallback, Object userState)
        {
            AddSoapHeader();
            return arch.BeginRetrieveArchiveNames(userCallback, userState);
        }

        /// <summary>
        /// Ends the retrieve archive names.
        /// </summary>
        /// <param name="userContext">The user context.</param>
        /// <returns></returns>
        public XmlNode EndRetrieveArchiveNames(IAsyncResult userContext)
        {
            return arch.EndRetrieveArchiveNames(userContext);
        }

        /// <summary>
        /// Retrieves the export names.
        /// </summary>
        /// <returns></returns>
        public XmlNode RetrieveExportNames()
        {
            AddSoapHeader();
            return arch.RetrieveExportNames();
        }

        /// <summary>
        /// Backups the archive.
        /// </summary>
        /// <returns></returns>
        public ushort BackupArchive()
        {
            AddSoapHeader();
            return arch.BackupArchive();
        }

        /// <summary>
        /// Restores the archive.
        /// </summary>
        /// <param name="restoreName">Name of the restore.</param>
        /// <returns></returns>
        public ushort RestoreArchive(string restoreName)
        {
            AddSoapHeader();
            return arch.RestoreArchive(restoreName);
        }
        
        /// <summary>
        /// Export the archive. Full Export includes device inforamtion generally extensions and hardware defses.
        /// </summary>
        /// <param name="reference">Start export at provided reference. If null or empty begins export at root node.</param>
        /// <param name="exportName">Name of exported file in OUTPUT folder.</param>
        /// <param name="exportDateTime">date prefix to the name of the file</param>
        /// <param name="full">Specifies whether to do a &quot;Full&quot; export or not. If false it&apos;s a &quot;Full Net&quot; export.</param>
        /// <returns>Status of the operation.</returns>
        public ushort ExportArchive(string reference, string exportName, string exportDateTime, bool full)
        {
            AddSoapHeader();
            // reference may be null or empty, as the doc above allows. It is forwarded unchanged
            // and the service decides where the export starts.
            return arch.ExportArchive(reference, exportName, exportDateTime, full);
        }

        /// <summary>
        /// Imports the archive.
        /// </summary>
        /// <param name="reference">Starting import at provided reference. If null or empty, begins writes starting at source root node.</param>
        /// <param name="importName">Name of import file based in configured INPUT directory.</param>
        /// <returns>Status of the operation.</returns>
        public ushort ImportArchive(string reference, string importName, bool full)
        {
            AddSoapHeader();
            return arch.ImportArchive(reference, importName,full);
        }   
        
        /// <summary>
        /// Pastes the archive.
        /// </summary>
        /// <param name="archiveSource">The archive source.</param>
        /// <param name="source">The source.</param>
        /// <param name="destination">The destination.</param>
        /// <returns></returns>
        public GarvevexIII.WebServices.Interfaces.WritePropertyMultipleResult PasteArchive(string archiveSource, string source, string destination)
        {
            AddSoapHeader();
            return arch.PasteArchive(archiveSource, source, destination);
        }

        /// <summary>
        /// Pastes the extensions archive.
        /// </summary>
        /// <param name="archiveSource">The archive source.</param>
        /// <param name="sources">The sources.</param>
        /// <param name="destinations">The destinations.</param>
        /// <returns></returns>
        public GarvevexIII.WebServices.Interfaces.WritePropertyMultipleResult PasteExtensionsArchive(string archiveSource, string[] sources, string[] destinations)
        {
            AddSoapHeader();
            // sources and destinations go as two separate arrays. Pairing them up is left to the
            // caller and the service; no length comparison is made here.
            return arch.PasteExtensionsArchive(archiveSource, sources, destinations);
        }

        /// <summary>
        /// Loads the simulation device.
        /// </summary>
        /// <param name="reference">The reference.</param>
        /// <returns></returns>
        public ushort LoadSimulationDevice(string reference)
        {
            AddSoapHeader();
            return arch.LoadSimulationDevice(reference);
        }

        /// <summary>
        /// Gets the delete unbound references.
        /// </summary>
        /// <param name="reference">The reference.</param>
        /// <returns></returns>
        public GarvevexIII.CoreXmlDatatypes.objects GetDeleteUnboundReferences(string reference)
        {
            AddSoapHeader();
            return arch.GetDeleteUnboundReferences(reference);
        }

        #endregion Webservice Proxy Members

        /// <summary>
        /// Opens connection to website...
        /// </summary>
        public void Open()
        {
            // Creates a proxy only when none exists. arch is set in the same branch so both fields
            // point at the new proxy.
            if (proxyClass == null)
            {
                proxyClass = new WebReferences.ArchiveInterfaceProxy();
                arch = (WebReferences.ArchiveInterfaceProxy)proxyClass;
            }
        }

        /// <summary>
        /// Closes connection to website...
        /// </summary>
        public void Close()
        {
            // Dispose runs first, then arch is cleared. After this, every forwarding method and
            // SctArchiveName throw NullReferenceException until Open assigns arch again, and Open
            // does that only when proxyClass is null.
            Dispose();
            arch = null;
        }

        /// <summary>
        /// Gets or sets the name of the SCT archive. If Value is null default to using EBI_ARCHIVE.
        /// </summary>
        /// <value>The name of the SCT archive.</value>
        public string SctArchiveName
        {
            get
            {
                // Reads through arch.ArchiveValue with no null check, so this getter needs
                // ArchiveValue to be present on the proxy.
                return arch.ArchiveValue.Name;
            }
            set
            {
                // Null turns SCT addressing off, and any other string, empty included, turns it
                // on. The name is then written to the proxy even when it is null.
                if (value == null)
                {
                    IsSctUrl = false;
                }
                else
                {
                    IsSctUrl = true;
                }
                arch.ArchiveValue.Name = value;
            }
        }
    }
}
