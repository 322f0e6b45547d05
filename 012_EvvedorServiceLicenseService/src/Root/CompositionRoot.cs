/*
 * Registers the licence store, the RMS licence manager and their settings in a SimpleInjector
 * container, then keeps the container for later lookups through GetContainer. Initialize must run
 * before GetContainer returns anything. Each resolution of the store or manager builds a new
 * instance, and all of them share one ApplicationSettings and the null logger factory.
 */
using System.IO;
using Evvedor.Common.Configuration;
using Evvedor.Service.LicenseStore;
using Evvedor.Service.LicenseStore.Impl;
using Evvedor.Service.NextGen.Constants.Model;
using Evvedor.Service.RmsLicenseManager;
using Microsoft.Extensions.Logging;
using Microsoft.Extensions.Logging.Abstractions;
using SimpleInjector;

namespace Evvedor.Service.Root
{
    /// <summary>
    /// Registers the licence manager and its store. The store and the licence file live under
    /// DataBaseFilePath\Svc; by default DataBaseFilePath is the folder above the service's own.
    /// </summary>
    public static class CompositionRoot
    {
        private static Container _container;

        public static void Initialize(Container container)
        {
            // TrimEnd drops a trailing separator; without it, GetParent of "C:\A\B\" returns
            // "C:\A\B" rather than "C:\A".
            var defaultPath = Directory.GetParent(Path.GetFullPath(System.AppDomain.CurrentDomain.BaseDirectory).TrimEnd(Path.DirectorySeparatorChar)).FullName;
            // DataBaseFilePath falls back to that parent folder. RMS trace logging stays off
            // unless IsRmsTraceLogEnabled is set.
            var settings = new ApplicationSettings(AppSettings.GetStringValue("DataBaseFilePath", defaultPath), null, null, null, null, null,
                AppSettings.GetBoolValue("IsRmsTraceLogEnabled", false), AppSettings.GetStringValue("RmsLogSource", null));

            container.RegisterInstance(settings);
            container.RegisterInstance<ILoggerFactory>(NullLoggerFactory.Instance);
            // Transient, so each lookup builds a new XmlDataAccess.
            container.Register<IDataAccess>(() => new XmlDataAccess(settings, container.GetInstance<ILoggerFactory>()), Lifestyle.Transient);
            // Each RmsLib gets its own new XmlDataAccess from the registration above.
            container.Register(() => new RmsLib(container.GetInstance<IDataAccess>(), settings, container.GetInstance<ILoggerFactory>()), Lifestyle.Transient);
            _container = container;
        }

        public static Container GetContainer()
        {
            // Null until Initialize has run.
            return _container;
        }
    }
}
