namespace Evvedor.Ui.ViewModel
{
    using System;
    using System.Windows.Input;

    using Evvedor.Ui.AdornDecorator;
    using Evvedor.Ui.Common.Instances;
    using Evvedor.Ui.Model;

    /// <summary>
    /// View model class for NotificationDialog.
    /// </summary>
    public class NotificationDialogViewModel : ViewModelBase
    {
        #region Private Members

        /// <summary>
        /// Instance of the command which is used to close the notification dialog.
        /// </summary>
        private readonly ICommand closeNotificationDialogCommand;

        /// <summary>
        /// Backing store for dialog title.
        /// </summary>
        private string dialogTitle;

        /// <summary>
        /// Backing store for dialog content.
        /// </summary>
        private string dialogContent;

        /// <summary>
        /// Backing store for dialog type.
        /// </summary>
        private string dialogType;
        #endregion Private Members

        /// <summary>
        /// Initializes a new instance of the <see cref="NotificationDialogViewModel"/> class.
        /// </summary>
        /// <param name="dialogTitle">Passes dialog title.</param>
        /// <param name="dialogContent">Passes dialog content.</param>
        /// <param name="dialogType">Passes dialog type to determine whether it is Information/Error type dialog.</param>
        public NotificationDialogViewModel(string dialogTitle, string dialogContent, UiHelper.DialogType dialogType)
        {
            this.DialogTitle = dialogTitle;
            this.DialogContent = dialogContent;
            // The enum name is stored as a string, for example Error, so the view can tell an
            // information dialog from an error dialog.
            this.DialogType = dialogType.ToString();
            this.closeNotificationDialogCommand = new BaseCommand(this.CloseNotificationDialog);
        }

        /// <summary>
        /// Gets or sets the close dialog on completion action.
        /// </summary>
        public Action CloseDialogBox { get; set; }

        /// <summary>
        /// Gets or sets the title of the dialog to be displayed.
        /// </summary>
        public string DialogTitle
        {
            get
            {
                return this.dialogTitle;
            }

            set
            {
                this.dialogTitle = value;
                this.OnPropertyChanged("DialogTitle");
            }
        }

        /// <summary>
        /// Gets or sets the content of the dialog box to be displayed as body for Notification dialog.
        /// </summary>
        public string DialogContent
        {
            get
            {
                return this.dialogContent;
            }

            set
            {
                this.dialogContent = value;
                this.OnPropertyChanged("DialogContent");
            }
        }

        /// <summary>
        /// Gets or sets the dialog type based on if its Information/Error dialog.
        /// </summary>
        public string DialogType
        {
            get
            {
                return this.dialogType;
            }

            set
            {
                this.dialogType = value;
                this.OnPropertyChanged("DialogType");
            }
        }

        /// <summary>
        /// Gets the close notification dialog command.
        /// </summary>
        public ICommand CloseNotificationDialogCommand
        {
            get
            {
                return this.closeNotificationDialogCommand;
            }
        }

        /// <summary>
        /// Closes the notification dialog.
        /// </summary>
        /// <param name="sender">Passes any additional reference object if required else pass a null value.</param>
        public void CloseNotificationDialog(object sender)
        {
            // CloseDialogBox must be set by the view before this command runs, or Invoke throws
            // NullReferenceException.
            this.CloseDialogBox.Invoke();
            AdornSetter.RemoveDisabledLook();
        }
    }
}
