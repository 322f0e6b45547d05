/*
 * Shows error messages as a bulleted list with a close button, and offers a link to an HTML copy
 * of the bundle log, hiding that link when the log file is absent.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace JALBERIO.Setup.Stick.UI.Views
{
	public partial class ExceptionView : UserControl, IExceptionView
	{
		private ILog bundleLog;

		public ExceptionView(ILog bundleLog)
		{
			InitializeComponent();
			if (bundleLog.BundleLog == null || !bundleLog.BundleLog.Exists)
			{
				// hide the lblLog control because the log file is not available
				lblLog.Visibility = Visibility.Hidden;
			}
			this.bundleLog = bundleLog;
		}

		private void BtnClose_Click(object sender, RoutedEventArgs e)
		{
			Window.GetWindow(this)?.Close();
		}

		public void SetMessages(string[] exceptionMessages)
		{
			Dispatcher.BeginInvoke((Action)(() =>
			{
				foreach (var ex in exceptionMessages)
				{
					// Each message gets a bullet and a blank line, and text is appended, so
					// repeated calls add to the list.
					txtDetails.Text += $"• {ex}{Environment.NewLine}{Environment.NewLine}";
				}
			}));
		}

		private void LblLog_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
		{
			// For example "setup.log" becomes "setup", and "setup.html" under LocalApplicationData
			// is opened; a Win32Exception is only logged.
			var filename = bundleLog.BundleLog.Name.Replace(".log", string.Empty);
			try
			{
				Process.Start(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) + "\\" + filename + ".html");
			}
			catch (Win32Exception ex)
			{
				bundleLog.LogException(ex);
			}
		}
	}
}
