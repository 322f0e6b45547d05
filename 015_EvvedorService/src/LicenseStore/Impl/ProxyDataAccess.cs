/*
 * Stores the proxy configuration (manual flag, host URL, port) as XML in a file under the
 * configured database path, passed through EvvedorSecurity.Protect when written and Unprotect when
 * read. The parsed file is cached in xProxySettings. LoadProxyElement loads it on first use,
 * OpenProxySetting forces a fresh read, and CloseProxySetting drops the cache so the next access
 * rereads the file. A missing file, or an empty one, is replaced by a default document.
 * GetProxySetting and SetProxySetting work on the cached root element and write the whole document
 * back after any change.
 */
using System;
using System.IO;
using System.Linq;
using System.Text;
using System.Xml;
using System.Xml.Linq;
using Microsoft.Extensions.Logging;
using Evvedor.Service.Constants.Model;
using Evvedor.Service.Constants.Properties;
using Evvedor.Service.NextGen.Constants;
using Evvedor.Service.NextGen.Constants.Model;
using Evvedor.Service.NextGen.LicenseStore.Implementation;

namespace Evvedor.Service.LicenseStore.Impl
{
    /// <summary>
    /// Methods of proxy setting data access
    /// </summary>
    public class ProxyDataAccess : IProxyDataAccess
    {
        /// <summary>
        /// The logwriter
        /// </summary>
        private readonly ILogger<ProxyDataAccess> logWriter;

        /// <summary>
        /// Supplies DataBaseFilePath, the root folder of the store file.
        /// </summary>
        private readonly ApplicationSettings _appSettings;

        /// <summary>
        /// The x proxy settings
        /// </summary>
        private XDocument xProxySettings = null;

        /// <summary>
        /// Initializes a new instance of the <see cref="ProxyDataAccess" /> class.
        /// </summary>
        public ProxyDataAccess(ILoggerFactory loggerFactory, ApplicationSettings appSettings)
        {
            // A null factory leaves logWriter null, and it is then passed unchanged to every
            // Logger call below.
            this.logWriter = loggerFactory?.CreateLogger<ProxyDataAccess>();
            _appSettings = appSettings ?? throw new ArgumentNullException(nameof(appSettings));
        }

        /// <summary>
        /// Gets the proxy setting path.
        /// </summary>
        /// <value>
        /// The proxy setting path.
        /// </value>
        private string ProxySettingPath
        {
            get
            {
                // Rebuilt on each access, e.g. a DataBaseFilePath of C:\Data gives
                // C:\Data\Svc\ProxySetting.xml.
                return Path.Combine(_appSettings.DataBaseFilePath, "Svc", "ProxySetting.xml");
            }
        }

        /// <summary>
        /// Opens the proxy setting.
        /// </summary>
        public void OpenProxySetting()
        {
            // Dropping the cache first makes the load read the file again instead of keeping
            // earlier in-memory state.
            CloseProxySetting();
            this.LoadProxySetting();
        }

        /// <summary>
        /// Closes the proxy setting.
        /// </summary>
        public void CloseProxySetting()
        {
            // Nothing is written here; every change is already saved when it is made.
            this.xProxySettings = null;
        }

        /// <summary>
        /// Sets the proxy setting.
        /// </summary>
        /// <param name="proxySettingDetails">The proxy setting details.</param>
        public void SetProxySetting(ProxySettingDetails proxySettingDetails)
        {
            Logger.MethodLog(this.logWriter, "ProxyDataAccess.SetProxySetting", true);
            // May read and decrypt the file if nothing is cached yet; returns the ProxySettings
            // root element.
            var proxyElement = this.LoadProxyElement();
            var isManualBind = proxyElement.Elements("IsManual").FirstOrDefault();
            var proxyHostUrlBind = proxyElement.Elements("Url").FirstOrDefault();
            var proxyPortNoBind = proxyElement.Elements("Port").FirstOrDefault();
            // All three child elements must exist; if any is missing, the call changes nothing and
            // writes nothing.
            if (proxyHostUrlBind != null && proxyPortNoBind != null && isManualBind != null)
            {
                // A bool becomes "True" or "False", which Convert.ToBoolean in GetProxySetting
                // parses back.
                isManualBind.Value = Convert.ToString(proxySettingDetails.IsManual);
                proxyHostUrlBind.Value = proxySettingDetails.ProxyHostUrl;
                // A null, empty or whitespace port is stored as "80"; any other text, e.g. "8080",
                // is kept as given.
                proxyPortNoBind.Value = string.IsNullOrWhiteSpace(proxySettingDetails.ProxyPortNo) ? "80" : proxySettingDetails.ProxyPortNo;
                // The edits went into the cached document through the element references, so
                // saving xProxySettings writes them.
                SaveDataInEncryptedFormat(xProxySettings);
            }

            Logger.MethodLog(this.logWriter, "ProxyDataAccess.SetProxySetting", false);
        }

        /// <summary>
        /// Gets the proxy setting.
        /// </summary>
        /// <returns>ProxySettingDetails</returns>
        public ProxySettingDetails GetProxySetting()
        {
            Logger.MethodLog(this.logWriter, "ProxyDataAccess.GetProxySetting", true);

            // If any element is missing, this object is returned with its default values.
            ProxySettingDetails proxySettingDetails = new ProxySettingDetails();
            var proxyElement = this.LoadProxyElement();
            var isManualBind = proxyElement.Elements("IsManual").FirstOrDefault();
            var proxyHostUrlBind = proxyElement.Elements("Url").FirstOrDefault();
            var proxyPortNoBind = proxyElement.Elements("Port").FirstOrDefault();
            if (proxyHostUrlBind != null && proxyPortNoBind != null && isManualBind != null)
            {
                // A blank port in the file is replaced by "80" and saved, so a read can also
                // change the store.
                if (string.IsNullOrWhiteSpace(proxyPortNoBind.Value))
                {
                    proxyPortNoBind.Value = "80";
                    SaveDataInEncryptedFormat(xProxySettings);
                }
                // An empty IsManual counts as false; text that is not a boolean makes
                // Convert.ToBoolean throw FormatException.
                proxySettingDetails.IsManual = !string.IsNullOrWhiteSpace(isManualBind.Value) && Convert.ToBoolean(isManualBind.Value);
                proxySettingDetails.ProxyHostUrl = proxyHostUrlBind.Value;
                proxySettingDetails.ProxyPortNo = proxyPortNoBind.Value;
            }

            Logger.MethodLog(this.logWriter, "ProxyDataAccess.GetProxySetting", false);

            return proxySettingDetails;
        }

        /// <summary>
        /// Creates the proxy setting store.
        /// </summary>
        private void CreateProxySettingStore()
        {
            Logger.MethodLog(this.logWriter, "ProxyDataAccess.CreateProxySettingStore", true);
            try
            {
                // File.Create creates or truncates the file and the handle is closed at once; any
                // failure is only logged, and the write below tries again, letting its own
                // exception propagate.
                var singleFile = System.IO.File.Create(ProxySettingPath);
                singleFile.Close();
                singleFile.Dispose();
            }
            catch (Exception ex)
            {
                Logger.Fatal(this.logWriter, "ProxyDataAccess.CreateProxySettingStore", ex.Message);
            }
            // Default content: manual off, empty URL and port. It is protected so that the
            // Unprotect call in LoadProxySetting can read it back.
            File.WriteAllBytes(ProxySettingPath,
                            EvvedorSecurity.Protect(
                                Encoding.UTF8.GetBytes(
                                    "<ProxySettings><IsManual>false</IsManual><Url></Url><Port></Port></ProxySettings>")));

            Logger.MethodLog(this.logWriter, "ProxyDataAccess.CreateProxySettingStore", false);
        }

        /// <summary>
        /// Loads the proxy setting.
        /// </summary>
        private void LoadProxySetting()
        {
            Logger.MethodLog(this.logWriter, "ProxyDataAccess.LoadProxySetting", true);
            try
            {
                // A missing file is first created with default content so that the read below
                // finds it.
                if (!File.Exists(this.ProxySettingPath))
                {
                    this.CreateProxySettingStore();
                }

                // Read path: raw bytes, then Unprotect, then UTF-8 text, then XDocument; the
                // result replaces the cache.
                this.xProxySettings = XDocument.Parse(Encoding.UTF8.GetString(EvvedorSecurity.Unprotect(File.ReadAllBytes(this.ProxySettingPath))));               
            }
            catch (XmlException ex)
            {
                // An empty file gives this message; the file is rewritten with defaults and then
                // read again into the cached document.
                if (ex.Message == "Root element is missing.")
                {
                    this.CreateProxySettingStore();
                    this.xProxySettings = XDocument.Parse(Encoding.UTF8.GetString(EvvedorSecurity.Unprotect(File.ReadAllBytes(this.ProxySettingPath))));
                }              
            }
            catch (FileNotFoundException)
            {
                // Thrown again with the resource message, e.g. when the file disappears between
                // the existence check and the read.
                throw new FileNotFoundException(Resource.ERROR_PROXY_STORE_NOT_FOUND);
            }

            Logger.MethodLog(this.logWriter, "ProxyDataAccess.LoadProxySetting", false);
        }

        /// <summary>
        /// Loads the proxy element.
        /// </summary>
        /// <returns>XElement</returns>
        private XElement LoadProxyElement()
        {
            Logger.MethodLog(this.logWriter, "ProxyDataAccess.LoadProxyElement", true);
            // The file is read only when nothing is cached; later calls use the in-memory document
            // until Open or Close is called.
            if (this.xProxySettings == null)
            {
                this.LoadProxySetting();
            }

            XElement proxyElement = this.xProxySettings.Element("ProxySettings");
            Logger.MethodLog(this.logWriter, "ProxyDataAccess.LoadProxyElement", false);

            return proxyElement;
        }

        /// <summary>
        /// Saves the data in encrypted format.
        /// </summary>
        /// <param name="document">The document.</param>
        private void SaveDataInEncryptedFormat(XDocument document)
        {
            // Overwrites the whole file with the protected UTF-8 text of the given document, which
            // callers pass as the cached xProxySettings.
            File.WriteAllBytes(this.ProxySettingPath,
                            EvvedorSecurity.Protect(Encoding.UTF8.GetBytes(document.ToString())));
        }
    }
}
