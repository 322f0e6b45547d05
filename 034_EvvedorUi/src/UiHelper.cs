namespace Evvedor.Ui
{
    using System;
    using System.Linq;
    using System.Windows;
    using System.Windows.Input;
    using System.Windows.Threading;

    using Evvedor.Common.Service;
    using Evvedor.Ui.Properties;
    using Evvedor.Ui.Utility;
    using Evvedor.Ui.View;

    /// <summary>
    /// Static helpers shared by the windows; several members use Application.Current and show modal
    /// dialogs.
    /// </summary>
    public static class UiHelper
    {
        /// <summary>
        /// True while the wait cursor is set; lets SetBusyState ignore repeat calls so only one
        /// timer exists at a time.
        /// </summary>
        private static bool isBusy;

        public enum DialogType
        {
            Info = 1,

            Warning = 2,

            Error = 3,

            Success = 4
        }

        /// <summary>
        /// Formats action date
        /// </summary>
        /// <param name="actionDate"> unformatted action date</param>
        /// <param name="isDateInLocalFormat">true if date is in local format</param>
        /// <returns> formatted action date</returns>
        public static string FormatActionDate(string actionDate, bool isDateInLocalFormat)
        {
            // Non-numeric input, including null and empty strings, fails TryParse and is returned
            // unchanged.
            if (double.TryParse(actionDate, out var actionTimeStamp))
            {
                var dateTime = (ConvertFromUnixTimestamp(actionTimeStamp));
                // Gives the date part only, with no time.
                return dateTime.ToString(GetDateFormat(dateTime));
            }

            return actionDate;
        }

        /// <summary>
        /// Formats action time
        /// </summary>
        /// <param name="actionDateTime"> unformatted action time</param>
        /// <returns> formatted action time</returns>
        public static string FormatActionDateTime(string actionDateTime)
        {
            if (double.TryParse(actionDateTime, out var actionTimeStamp))
            {
                return FormatDateTime(ConvertFromUnixTimestamp(actionTimeStamp));
            }

            return actionDateTime;
        }

        /// <summary>
        /// Returns formatted date-time
        /// </summary>
        /// <param name="dt">date time to be formatted</param>
        /// <returns>formatted string</returns>
        public static string FormatDateTime(DateTime dt)
        {
            // The time is always 24-hour "HH:mm:ss" whatever the culture, joined to the date by
            // one space.
            return dt.ToString(GetDateFormat(dt) + " " + GetSystemTimePattern());
        }

        /// <summary>
        /// Gets the format of date
        /// </summary>
        /// <param name="dt"> date time of request</param>
        /// <returns>format of date</returns>
        public static string GetDateFormat(DateTime dt)
        {
            // Where the culture renders the abbreviated month as a number, the full month pattern
            // "MMMM" is used instead; otherwise "MMM" is kept.
            return int.TryParse(dt.ToString("MMM"), out _) ? "yyyy-MMMM-dd" : "yyyy-MMM-dd";
        }

        /// <summary>
        /// Handles the exception from Client Proxy and shows Proxy dialog if the exception is validation error for proxy credential.
        /// </summary>
        /// <param name="exceptionMessage"> The exception message.</param>
        /// <returns>Returns boolean value whether the retry is required or not. True if retry is required, else false</returns>
        public static bool HandleException(string exceptionMessage)
        {
            // Only an exact match with the code's decimal text counts; a message with any other
            // text around the code goes to the last branch.
            if (string.Equals(exceptionMessage, ((int)ServerMessageCodes.CLCResponseCodes.ProxyAuthenticationFailed).ToString()))
            {
                try
                {
                    // Only the first owned window is closed; any other owned windows stay open.
                    if (Application.Current.MainWindow.OwnedWindows.Count > 0 && Application.Current.MainWindow.OwnedWindows[0] != null)
                    {
                        Application.Current.MainWindow.OwnedWindows[0].Close();
                    }
                }
                catch
                {
                    //Need not throw exception since we are just closing dialog if already opened.
                }

                // The proxy dialog appears only when the stored credentials fail validation;
                // otherwise the flag below alone decides the retry.
                if (!CommonMethods.ValidateStoredCredentials())
                {
                    var dialog = new ProxyDialog(Model.ProxyRequester.LicenseModule, string.Empty);
                    dialog.ShowDialog();
                }

                // The flag is cleared once read, so a Continue click is not counted again on a
                // later failure.
                if (UserProfile.IsProxyDialogContinueClicked)
                {
                    UserProfile.IsProxyDialogContinueClicked = false;
                    return true;
                }
            }
            else if (string.Equals(exceptionMessage, ((int)ServerMessageCodes.CLCResponseCodes.NetworkConnectionError).ToString()))
            {
                var notificationDialog = new NotificationDialog(
                           Resource.SAM_WindowTitleForConnectionError,
                           Resource.SAM_USERMSG_NO_INTERNET_CONNECTION,
                           UiHelper.DialogType.Error);
                notificationDialog.ShowMessage();
            }
            else
            {
                // user friendly message will be displayed for other errors.
                GetUserErrorMessage(exceptionMessage, Resource.SAM_WindowTitleForConnectionError);
            }

            // Network errors and every other code never ask for a retry.
            return false;
        }

        /// <summary>
        /// Sets the busy state
        /// </summary>
        public static void SetBusyState()
        {
            // Only switches the busy state on; it clears itself once the dispatcher goes idle.
            SetBusyState(true);
        }

        /// <summary>
        /// Sets busy state
        /// </summary>
        /// <param name="busy">set if busy</param>
        private static void SetBusyState(bool busy)
        {
            // Returning on no change keeps a second call from starting a second timer.
            if (busy == isBusy)
            {
                return;
            }

            isBusy = busy;
            try
            {
                Mouse.OverrideCursor = busy ? Cursors.Wait : null;
            }
            catch (Exception)
            {
                // Exceptions are rethrown only while an application exists; with
                // Application.Current null they are ignored.
                if (Application.Current != null)
                {
                    throw;
                }
            }

            if (isBusy)
            {
                try
                {
                    // A zero-interval timer at ApplicationIdle priority ticks only after pending
                    // dispatcher work is done, so the wait cursor lasts until the UI is idle. This
                    // constructor starts the timer at once.
                    new DispatcherTimer(
                        TimeSpan.FromSeconds(0),
                        DispatcherPriority.ApplicationIdle,
                        DispatcherTimerTick,
                        Application.Current.Dispatcher);
                }
                catch (Exception)
                {
                    if (Application.Current != null)
                    {
                        throw;
                    }
                }
            }
        }

        /// <summary>
        /// Handles the tick event of Dispatcher Timer
        /// </summary>
        /// <param name="sender">caller of the event</param>
        /// <param name="e"> Event Data</param>
        private static void DispatcherTimerTick(object sender, EventArgs e)
        {
            // sender should be dispatcher timer
            if (!(sender is DispatcherTimer dispatcherTimer))
            {
                return;
            }

            // Stop is needed because a zero-interval timer would otherwise keep ticking.
            SetBusyState(false);
            dispatcherTimer.Stop();
        }

        /// <summary>
        /// Gets the system time pattern
        /// </summary>
        /// <returns> returns the system time in string</returns>
        public static string GetSystemTimePattern()
        {
            // Fixed pattern, not read from the system culture.
            return "HH:mm:ss";
        }

        /// <summary>
        /// Shows the user-friendly error message for the internal code.
        /// </summary>
        /// <param name="exceptionMessage">internal error code</param>
        /// <param name="dialogTitle">Dialog Title</param>
        private static void GetUserErrorMessage(string exceptionMessage, string dialogTitle)
        {
            var notificationDialog = new NotificationDialog(
                                                   dialogTitle,
                                                   UserNotification.GetNotification(exceptionMessage));
            notificationDialog.ShowMessage();
        }

        /// <summary>
        /// Converts Unix timestamp to DateTime. UNIX timestamps are the number of seconds
        /// since 1st January 1970.
        ///
        /// Converts UNIX timestamp to DateTime in Local Time.
        /// </summary>
        ///
        /// <param name="timestamp">Unix timestamp.</param>
        ///
        /// <returns>DateTime representation.</returns>
        public static DateTime ConvertFromUnixTimestamp(double timestamp)
        {
            // The origin has Kind Unspecified, which ConvertTimeFromUtc treats as UTC. For
            // example, 3600 gives 01:00 UTC on the origin day, then shifted by the local offset.
            // Values outside the DateTime range make AddSeconds throw.
            var origin = new DateTime(1970, 1, 1, 0, 0, 0, 0);
            return TimeZoneInfo.ConvertTimeFromUtc(origin.AddSeconds(timestamp), TimeZoneInfo.Local);
        }

        /// <summary>
        /// Gets the number of days left from current date.
        /// </summary>
        ///
        /// <param name="expiringTimeStamp">Expiring timestamp from license file.</param>
        public static double NumberOfDaysLeft(string expiringTimeStamp)
        {
            // The epoch is shifted to local time, so subtracting it from DateTime.Now gives the
            // current Unix seconds.
            var UnixEpoch = new DateTime(1970, 1, 1, 0, 0, 0, 0).ToLocalTime();

            TimeSpan DateTimeLocalTS = DateTime.Now - UnixEpoch;
            double DateTimeLocal = DateTimeLocalTS.TotalSeconds;

            // Result is in fractional days and negative once expired; for example, an expiry
            // 129600 seconds ahead gives 1.5. Double.Parse throws on null or non-numeric input.
            double NumberofDaysLeft = (Double.Parse(expiringTimeStamp) - DateTimeLocal) / 86400;
            return NumberofDaysLeft;
        }

        /// <summary>
        /// Converts Unix timestamp to DateTime. UNIX timestamps are the number of seconds
        /// since 1st January 1970.
        ///
        /// Converts linux/unix timestamp to DateTime in UTC.
        /// </summary>
        ///
        /// <param name="timestamp">Unix timestamp.</param>
        ///
        /// <returns>DateTime representation.</returns>
        public static DateTime ConvertFromUnixTimestamp_UTC(double timestamp)
        {
            var origin = new DateTime(1970, 1, 1, 0, 0, 0, 0);
            // Converting to the UTC zone keeps the clock time and marks the result as UTC.
            return TimeZoneInfo.ConvertTimeFromUtc(origin.AddSeconds(timestamp), TimeZoneInfo.Utc);
        }

        /// <summary>
        /// Convert string value to double
        /// </summary>
        /// <param name="value"> value to convert</param>
        /// <returns> double value.</returns>
        public static double ConvertToDouble(string value)
        {
            if (double.TryParse(value, out var actualDouble))
            {
                return actualDouble;
            }

            // Null, empty or non-numeric input all give 0.
            return 0;
        }

        /// <summary>
        /// Force Refresh UI
        /// </summary>
        public static void ForceRefreshUI()
        {
            var frame = new DispatcherFrame();
            // The nested frame ends once Render-priority work has run, so pending layout and
            // drawing happen before PushFrame returns.
            Dispatcher.CurrentDispatcher.BeginInvoke(DispatcherPriority.Render, new DispatcherOperationCallback((parameter) => { frame.Continue = false; return null; }), null);
            Dispatcher.PushFrame(frame);
            // The empty Background-priority call then waits for lower-priority work queued on the
            // application dispatcher.
            System.Windows.Application.Current.Dispatcher.Invoke(DispatcherPriority.Background, new Action(() => { }));
        }
    }
}
