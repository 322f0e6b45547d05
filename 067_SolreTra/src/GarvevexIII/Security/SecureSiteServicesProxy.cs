using System;
using System.Collections;
using System.Web.Services.Protocols;
using System.Xml;
using SolreTra.Garvevex;
using SolreTra.Garvevex.SiteDirector.Models;
using SolreTra.GarvevexIII;
using SolreTra.GarvevexIII.CoreXmlDatatypes;
using SolreTra.GarvevexIII.Diagnostics;
using SolreTra.GarvevexIII.SiteDirector;
using SolreTra.GarvevexIII.WebReferences;

namespace SolreTra.GarvevexIII.Security
{
    /// <summary>
    /// Wraps the generated site services proxy for device check-in and unregistration. Each request
    /// adds the security header first.
    /// </summary>
    public sealed class SecureSiteServicesProxy : SecureWebServiceProtocol, ISiteServicesProxyExtention
    {
        #region Constants
        private const string CLASSNAME = "SecureSiteServicesProxy";
        #endregion Constants

        /// <summary>
        /// Returns a new SecureSiteServicesProxy instance that is not yet
        /// bound to a host.
        /// </summary>
        public SecureSiteServicesProxy() : this(string.Empty)
        { }

        private SharedTraceSwitch traceSiteServices =
            new SharedTraceSwitch(SwitchId.SiteReferences);

        /// <summary>
        /// Returns a new SecureSiteServicesProxy instance configured
        /// to communicate with the specified host (IP address).
        /// </summary>
        /// <param name="hostName">The IP address of a Site Director server.</param>
        public SecureSiteServicesProxy(string hostName)
            : base(new SiteServicesProxy())
        { 
            // The base receives a bare proxy; the host comes only through Hostname.
            Hostname = hostName;
        }

        #region Methods
        /// <summary>
        /// Wrapper function for IAmLive that sets the check-in parameters of a device.
        /// </summary>
        /// <param name="macAddress">Mac address</param>
        /// <param name="hostName">Host name</param>
        /// <param name="ipAddress">IP address</param>
        /// <param name="ipSubnetMask">IP subnet mask</param>
        /// <param name="classId">Class id</param>
        /// <param name="classVersion">Class version</param>
        /// <param name="type">Node type</param>
        /// <param name="itemName">Item name</param>
        /// <param name="checkInInterval">Check in interval.</param>
        /// <param name="deviceGoneInterval">Device gone interval.</param>
        /// <param name="isLicensed">Is licensed.</param>
        /// <returns>The response.</returns>
        public XmlNode IAmLiveSetParameters(
            string macAddress,
            string hostName, string ipAddress, string ipSubnetMask,
            string classId, string classVersion, nodeType type,
            string itemName, TimeSpanWrapper checkInInterval, TimeSpanWrapper deviceGoneInterval,
            bool isLicensed)
        {
            AddSoapHeader();
            // All arguments are forwarded unchanged; the reply node is returned without
            // interpretation.
            return SiteServices.IAmLiveSetParameters(macAddress, hostName, ipAddress, ipSubnetMask, classId, classVersion, type, itemName, checkInInterval, deviceGoneInterval, isLicensed);
        }

        /// <summary>
        /// Wrapper function for IAmLive that sets the check-in parameters of a device
        /// together with check in flags.
        /// </summary>
        /// <param name="macAddress">Mac address</param>
        /// <param name="hostName">Host name</param>
        /// <param name="ipAddress">IP address</param>
        /// <param name="ipSubnetMask">IP subnet mask</param>
        /// <param name="classId">Class id</param>
        /// <param name="classVersion">Class version</param>
        /// <param name="type">Node type</param>
        /// <param name="itemName">Item name</param>
        /// <param name="checkInInterval">Check in interval</param>
        /// <param name="deviceGoneInterval">Device gone interval</param>
        /// <param name="isLicensed">Is licensed</param>
        /// <param name="flags">Check in flags</param>
        /// <param name="outputParams">Outpu params</param>
        /// <returns>The response.</returns>
        public XmlNode IAmLiveSetParametersWithFlags(string macAddress,
            string hostName, string ipAddress, string ipSubnetMask,
            string classId, string classVersion, nodeType type,
            string itemName, TimeSpanWrapper checkInInterval, TimeSpanWrapper deviceGoneInterval,
            bool isLicensed, Flags flags, out ArrayList outputParams)
        {
            AddSoapHeader();
            // outputParams is filled by the proxy call and passed straight through to the caller.
            return SiteServices.IAmLiveSetParametersWithFlags(macAddress, hostName, ipAddress, ipSubnetMask, classId, classVersion, type, itemName, checkInInterval, deviceGoneInterval, isLicensed, flags, out outputParams);
        }

        /// <summary>
        /// Wrapper function for IAmLive that supports requestModel that supports requestTime, ComputerName & BACnet address.
        /// </summary>
        /// <param name="requestModel">requestModel</param>
        /// <param name="siteDirectorDetails">siteDirectorDetails</param>
        /// <returns>The response.</returns>
        public XmlNode IAmLiveWithRequestModel(IamAliveRequestModel requestModel, out SiteDirectorDetails siteDirectorDetails)
        {
            AddSoapHeader();
            return SiteServices.IAmLiveWithRequestModel(requestModel, out siteDirectorDetails);
        }

        /// <summary>
        /// Wrapper function for IAmLive that provides the current date and time
        /// on the Site Director if successful.
        /// </summary>
        /// <param name="macAddress">Mac address</param>
        /// <param name="isLicensed">Is licensed</param>
        /// <param name="siteDateTime">The current date and time on the Site Director.</param>
        /// <returns>The response.</returns>
        public XmlNode IAmLive(string macAddress, bool isLicensed, out DateTime siteDateTime)
        {
            AddSoapHeader();
            // siteDateTime comes from the proxy's out parameter; this wrapper does not convert it.
            return SiteServices.IAmLive(macAddress, isLicensed, out siteDateTime);
        }

        /// <summary>
        /// Unregisters an BacnetDevice or network engine.
        /// </summary>
        /// <param name="deviceReference">Device reference</param>
        public void UnregisterDevice(string deviceReference)
        {
            AddSoapHeader();
            SiteServices.UnregisterDevice(deviceReference);
        }

        /// <summary>
        /// Unregisters an BacnetDevice or network engine.
        /// </summary>
        /// <param name="deviceReference">Device reference</param>
        public void UnregisterDevice(FullyQualifiedReference deviceReference)
        {
            // The string form of the reference is sent. A null argument throws here, before any
            // header or request.
            UnregisterDevice(deviceReference.ToString());
        }

        #region Site Directlry Proxy Methods
        /// <summary>
        /// Opens the communication channel to the Site Director being represented.
        /// </summary>
        public void Open()
        {
            // Time synchronization is on by default.
            this.Open(true);
        }

        /// <summary>
        /// Opens the communication channel to the BAS Site Director being represented.
        /// </summary>
        public void Open(bool useTimeSynce)
        {
            // The time-sync flag is applied only when a new proxy is created. If one is already
            // open, the argument has no effect.
            if (proxyClass == null)
            {
                proxyClass = new SiteServicesProxy();
                proxyClass.SetSystemTime = useTimeSynce;
            }
        }

        /// <summary>
        /// Closes the communication channel to the BAS Site Director being represented.
        /// </summary>
        public void Close()
        {
            // Disposes before dropping the reference, so a later Open creates a fresh proxy with
            // its own time-sync setting.
            Dispose();
            proxyClass = null;
        }

        /// <summary>
        /// Aborts the communication channel to the BAS Site Director being represented.
        /// </summary>
        public void Abort()
        {
            // Does nothing when already closed. Otherwise it aborts in-flight work first, then
            // disposes and drops the proxy.
            if (proxyClass != null)
            {
                proxyClass.Abort();
                Close();
            }
        }

        public RequestSetSystemTimeCallback RequestSetSystemTimeHandler
        {
            // This reads proxyClass directly, so it throws when no proxy is open. A handler set
            // here is lost when Close drops the proxy.
            get { return proxyClass.RequestSetSystemTimeHandler; }
            set { proxyClass.RequestSetSystemTimeHandler = value; }
        }

        /// <summary>
        /// Returns the SiteServices proxy class.
        /// </summary>
        private SiteServicesProxy SiteServices
        {
            // After Close this is null until Open runs again.
            get { return (SiteServicesProxy)proxyClass; }
        }
        #endregion Site Directlry Proxy Methods
        #endregion
    }
}
