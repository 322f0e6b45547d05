namespace TimerServiceControl
{
    using System;
    using System.Windows.Threading;
    using Evvedor.Ui.EventManager;
    using Evvedor.Ui.Events;

    /// <summary>
    /// Timers of the main window: the periodic refresh of licences and product updates, and the
    /// check of the update scheduler's status.
    /// </summary>
    public static class TimerService
    {
        private static readonly TimeSpan RefreshInterval = TimeSpan.FromMinutes(15);
        private static readonly TimeSpan SchedulerStatusInterval = TimeSpan.FromMinutes(5);
        private static DispatcherTimer refreshTimer;
        private static DispatcherTimer schedulerStatusTimer;

        public static event EventHandler<RefreshLicenseEventArgs> RefreshLicense;

        public static event EventHandler<RefreshProductUpdateEventArgs> RefreshProductUpdate;

        public static event EventHandler<RefreshProductUpdateEventArgs> RefreshSchedulerFailedProductStatus;

        /// <summary>
        /// Set when a product update refresh came while a dialog was open.
        /// </summary>
        public static bool RefreshProductUpdatePending { get; set; }

        public static void StartTimer()
        {
            if (refreshTimer == null)
            {
                refreshTimer = new DispatcherTimer { Interval = RefreshInterval };
                refreshTimer.Tick += (s, e) =>
                {
                    RefreshLicense?.Invoke(null, new RefreshLicenseEventArgs());
                    RefreshProductUpdate?.Invoke(null, new RefreshProductUpdateEventArgs());
                };
            }
            refreshTimer.Start();
        }

        public static void StopTimer()
        {
            refreshTimer?.Stop();
            schedulerStatusTimer?.Stop();
        }

        public static void StartSchedulerUpdatationStatusTimer()
        {
            if (schedulerStatusTimer == null)
            {
                schedulerStatusTimer = new DispatcherTimer { Interval = SchedulerStatusInterval };
                schedulerStatusTimer.Tick += (s, e) => RefreshSchedulerFailedProductStatus?.Invoke(null, new RefreshProductUpdateEventArgs());
            }
            schedulerStatusTimer.Start();
        }

        /// <summary>
        /// Runs the product update refresh that was put off while a dialog was open.
        /// </summary>
        public static void ExecutePendingRefresh()
        {
            if (RefreshProductUpdatePending)
            {
                RefreshProductUpdate?.Invoke(null, new RefreshProductUpdateEventArgs());
            }
        }
    }
}
