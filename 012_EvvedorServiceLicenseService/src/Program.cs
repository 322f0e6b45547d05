using System.ServiceProcess;

namespace Evvedor.Service.LicenseService
{
    internal static class Program
    {
        /// <summary>
        /// The main entry point for the application.
        /// </summary>
        private static void Main()
        {
            // Hands the service to the Service Control Manager; this call blocks until the service
            // stops.
            ServiceBase.Run(new ServiceBase[]{new LicenseService()});
        }
    }
}
