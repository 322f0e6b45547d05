/*
 * Lets the user choose an install directory; Model starts as the given path and is replaced only
 * when Validate accepts a path. Browse validates before filling the text box, and IsValid
 * validates the text box, falling back to the Model path when it is empty. Validation rejects
 * paths under the user profile unless allowed, then compares free space on the path's drive with
 * totalInstalledSize.
 */
using JALBERIO.Setup.Stick.Validation;
using System;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Controls;

namespace JALBERIO.Setup.Stick.UI.Views
{
	public partial class InstallPathView : UserControl, IViewWithModel<DirectoryInfo>
	{
		private ILog log;
		private bool allowUsersFolder;
		private long totalInstalledSize;

		public DirectoryInfo Model { get; private set; }

		public InstallPathView(ILog log, DirectoryInfo installPath, long totalInstalledSize, bool allowUsersFolder = false)
		{
			InitializeComponent();
			this.log = log;
			this.totalInstalledSize = totalInstalledSize;
			this.allowUsersFolder = allowUsersFolder;

			Model = installPath;
			// Queued on the Dispatcher, so the text box is filled after the constructor returns.
			Dispatcher.BeginInvoke((Action)(() => txtPhysicalPath.Text = Model.FullName));
		}

		private void BtnBrowse_Click(object sender, RoutedEventArgs e)
		{
			var dialog = new System.Windows.Forms.FolderBrowserDialog();
			if (dialog.ShowDialog() == System.Windows.Forms.DialogResult.OK)
			{
				if (Validate(dialog.SelectedPath))
				{
					// A rejected folder leaves the text box as it was, with the reason shown.
					txtPhysicalPath.Text = dialog.SelectedPath;
				}
			}
		}

		public bool IsValid()
		{
			log.LogMessage("checking InstallPathView.IsValid()");
			log.LogMessage("txtPhysicalPath.Text: " + txtPhysicalPath.Text);
			if (string.IsNullOrEmpty(txtPhysicalPath.Text))
			{
				return Validate(Model.FullName);
			}
			
			return Validate(txtPhysicalPath.Text);
		}

		private bool Validate(string path)
		{
			SetValidationMessage(string.Empty);
			try
			{
				if (!allowUsersFolder)
				{
					// This is a plain prefix test on the path text, without case folding.
					if (path.StartsWith(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile)))
					{
						SetValidationMessage(Properties.Resources.CannotSelectUsersFolder);
						return false;
					}
				}
				
				// gets the drive info for the provided path
				var driveInfo = DriveInfo.GetDrives().Single(x => char.ToUpperInvariant(x.Name[0]) == char.ToUpperInvariant(path[0]));

				// check if the drive is ready
				if (driveInfo.IsReady)
				{
					if (driveInfo.AvailableFreeSpace >= totalInstalledSize)
					{
						Model = new DirectoryInfo(path);
						return true;
					}

					// Sizes are bytes divided by 1024³ and rounded to two places, for example
					// 5368709120 bytes shows as 5.
					SetValidationMessage($"{Properties.Resources.InsufficientDiskSpace} {Properties.Resources.FreeSpace} {Math.Round(driveInfo.AvailableFreeSpace / (1024f * 1024f * 1024f), 2)} {Properties.Resources.Gigabytes}. " +
						$"{Properties.Resources.RequiredDiskSpace} {Math.Round((totalInstalledSize) / (1024f * 1024f * 1024f), 2)} {Properties.Resources.Gigabytes}.");

					return false;
				}

				SetValidationMessage(Properties.Resources.DriveNotReady);
				return false;
			}
			catch (Exception ex)
			{
				SetValidationMessage(ex.Message);
				return false;
			}
		}

		public void SetValidationMessage(string message)
		{
			Dispatcher.BeginInvoke((Action)(() => tbkValidationMessage.Text = message));
		}
	}
}
