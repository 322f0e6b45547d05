namespace Evvedor.Service.LicenseService
{
    using Common;

    using Constants.Properties;

    using global::System;
    using global::System.ComponentModel;
    using global::System.IO;
    using global::System.Reflection;
    using global::System.Runtime.Caching;
    using global::System.ServiceModel;
    using global::System.ServiceProcess;
    using global::System.Threading;
    using global::System.Windows.Forms;

    using Root;

    using SimpleInjector;

    using Evvedor.Common.Logging;

    using Evvedor.Common.Configuration;

    using Evvedor.Common.Exceptions;

    internal class LicenseService : ServiceBase
    {
        #region Constructor
        /// <summary>
        ///     Initializes a new instance of the <see cref="LicenseService" /> class.
        /// </summary>
        public LicenseService()
        {
            this.logWriter = Evvedor.Common.Logging.Impl.Logger.Instance();
            this.logWriter.MethodLog("LicenseService", true);
            this.InitializeComponent();
            this.logWriter.MethodLog("LicenseService", false);
        }
        #endregion

        #region Methods
        /// <summary>
        ///     This function is called when the service is started
        /// </summary>
        /// <param name="args">
        ///     The args.
        /// </param>
        protected override void OnStart(string[] args)
        {
            this.logWriter.MethodLog(MethodBase.GetCurrentMethod().DeclaringType.Name, true);

            this.logWriter.MethodLog("LicenseServiceStart", true);
            // Static, so each start replaces the container built by any earlier start.
            container = new SimpleInjector.Container();
            CompositionRoot.Initialize(container);
            this.logWriter.Trace(
                MethodBase.GetCurrentMethod().DeclaringType.Name, 
                Resource.LICENSE_SERVICE_ONSTART_CONTAINER_INITIALIZED, 
                (object[])null);
            if (this.licenseServiceHost == null)
            {
                this.licenseServiceHost = new LicenseServiceHost();
            }

            // Configuration is encrypted before the endpoint starts, on every start.
            // DPAPI config protection is Windows only: Mono's provider saves the sections away empty.
            if (Environment.OSVersion.Platform == PlatformID.Win32NT) AppSettings.EncryptConfig();
            try
            {
                this.licenseServiceHost.StartServiceEndPoint();

                this.logWriter.Info(MethodBase.GetCurrentMethod().DeclaringType.Name, Resource.LICENSE_SERVICE_ONSTART_HOST_STARTED, (object[]) null);
            }
            catch (CommunicationObjectFaultedException communicationObjectFaultedException)
            {
                this.logWriter.Error(MethodBase.GetCurrentMethod().DeclaringType.Name, communicationObjectFaultedException.Message, (object[])null);
            }
            catch (global::System.TimeoutException timeoutException)
            {
                this.logWriter.Error(MethodBase.GetCurrentMethod().DeclaringType.Name, timeoutException.Message, (object[])null);
            }
            // Application.Run blocks, so the hidden form gets its own thread instead of holding up
            // OnStart.
            Thread thread = new Thread(this.RunMessagePump);
            thread.Start();
            this.logWriter.MethodLog(MethodBase.GetCurrentMethod().DeclaringType.Name, false);
            // Validation runs after the endpoint and message pump have started, so a failure here
            // only ends the pump via Application.Exit; the endpoint keeps running.
            if (!ThalesValidator.ValidateThalesLibraries())
            {
                this.logWriter.Error(MethodBase.GetCurrentMethod().DeclaringType.Name, "Thales assembly validation failed.", (object[])null);
                Application.Exit();
            }
        }

        public void RunMessagePump()
        {
            Application.Run(new HiddenForm());
        }

        /// <summary>
        ///     This function is called when the service is stopped
        /// </summary>
        protected override void OnStop()
        {
            this.logWriter.MethodLog("LicenseServiceStop", true);

            // Ends the hidden form's message loop, which closes the form and removes its
            // TimeChanged handler.
            Application.Exit();

            // Guards a stop that arrives without a host created in OnStart, so OnServiceStop
            // always has an instance.
            if (this.licenseServiceHost == null)
            {
                this.licenseServiceHost = new LicenseServiceHost();
            }

            this.licenseServiceHost.OnServiceStop();

            this.logWriter.MethodLog("LicenseService", false);

            // Failures while disposing the server or in the base stop are ignored so the closing
            // log entry is still written.
            try
            {
                if (this._server != null)
                {
                    this._server.Dispose();
                }

                base.OnStop();
            }
            catch (Exception)
            {
            }

            this.logWriter.MethodLog("LicenseServiceStop", false);
        }
        #endregion

        #region Fields
        /// <summary>
        /// The dependency container.
        /// </summary>
        private static SimpleInjector.Container container = null;
        /// <summary>
        ///     Initialize License Service Host variable.
        /// </summary>
        private LicenseServiceHost licenseServiceHost = null;

        /// <summary>
        ///     The server disposed when the service stops.
        /// </summary>
        private IDisposable _server = null;

        private readonly ILogger logWriter;
        #endregion

        #region Extra Methods
        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">
        /// The disposing.
        /// </param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }

            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.ServiceName = "LicenseService";
        }

        #endregion

        #region Fields
        /// <summary>
        /// Handle Container
        /// </summary>
        private IContainer components = null;
        #endregion
        #endregion
    }
}
