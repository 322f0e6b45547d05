namespace Evvedor.Ui.ViewModel
{
    using System;
    using System.Diagnostics;
    using System.IO;
    using AdornDecorator;
    using Properties;
    using System.Windows.Input;

    /// <summary>
    /// Provides a View Model for Offline Deactivate Notification Dialog window.
    /// </summary>
    public class OfflineDeactivateNotificationDialogViewModel : ViewModelBase
    {
        #region Fields

        private readonly ICommand browseToFileCommand;
        private readonly ICommand closeDialogCommand;
        private string deactivateOfflineDialogContent;
        private string productName;
        #endregion Fields

        #region CTOR
        /// <summary>
        /// Initializes a new instance of the <see cref="OfflineDeactivateNotificationDialogViewModel"/> class.
        /// </summary>
        public OfflineDeactivateNotificationDialogViewModel()
        {
            // Commands are made once, so bindings always get the same instances.
            this.browseToFileCommand = new BaseCommand(this.BrowseTofile);
            this.closeDialogCommand = new BaseCommand(this.CloseDeactivationDialog);
        }
        #endregion CTOR

        #region Properties

        /// <summary>
        /// Gets a value of Browsing to file
        /// </summary>
        public ICommand BrowseToFileCommand
        {
            get
            {
                return this.browseToFileCommand;
            }
        }

        /// <summary>
        /// Gets or sets the method to close dialog box.
        /// </summary>
        public Action CloseDialogBox { get; set; }

        /// <summary>
        /// Gets a value of Closing Dialog box
        /// </summary>
        public ICommand CloseDialogBoxCommand
        {
            get
            {
                return this.closeDialogCommand;
            }
        }

        /// <summary>
        /// Gets or sets  Deactivation Dialog Message
        /// </summary>
        public string DeactivateOfflineDialogContent
        {
            get
            {
                return this.deactivateOfflineDialogContent;
            }

            set
            {
                this.deactivateOfflineDialogContent = value;
                this.OnPropertyChanged("DeactivateOfflineDialogContent");
            }
        }

        /// <summary>
        /// Gets or sets License Release FileName
        /// </summary>
        public string LicenseReleaseFileName { get; set; }        

        /// <summary>
        /// Gets or sets a value of License Release File Path
        /// </summary>
        public string LicenseReleaseFilePath { get; set; }

        /// <summary>
        /// Gets or sets  Product Name
        /// </summary>
        public string ProductName
        {
            get
            {
                return this.productName;
            }

            set
            {
                this.productName = value;
                this.OnPropertyChanged("ProductName");
                // Setting the product name also rebuilds the dialog text, so assign ProductName
                // after any direct change to DeactivateOfflineDialogContent or that change is
                // overwritten.
                this.DeactivateOfflineDialogContent = string.Format(Resource.SAM_DeactivateOffineDialogContent_DeactivationSuccessfull, this.ProductName);
            }
        }
        #endregion Properties

        #region Methods

        /// <summary>
        /// Opens the folder of the license release file with the file selected.
        /// </summary>
        /// <param name="sender">Sender as object</param>
        private void BrowseTofile(object sender)
        {
            // The path is wrapped in quotes so Explorer's /select switch handles spaces; a quote
            // inside the path would end the argument early.
            string argument = "/select, \"" + this.LicenseReleaseFilePath + "\"";
            // When the path is null or does not exist, Explorer opens its default folder instead
            // of selecting a file.
            Process.Start("explorer.exe", argument);
        }

        /// <summary>
        /// close Deactivation Dialog
        /// </summary>
        /// <param name="sender"> Sender as obejct</param>
        private void CloseDeactivationDialog(object sender)
        {
            // Throws if the view never assigned CloseDialogBox.
            this.CloseDialogBox();
            AdornSetter.RemoveDisabledLook();
        }
        #endregion Methods
    }
}
