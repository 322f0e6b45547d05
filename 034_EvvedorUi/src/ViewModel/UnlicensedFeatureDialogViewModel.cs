/*
 * Backs a dialog that lists a product's unlicensed features. The constructor keeps the caller's
 * collection object itself and stores the product display name. DialogTitle inserts that name into
 * a resource format string each time it is read. The close command invokes the view-assigned
 * CloseDialogBox, removes the disabled look and raises the static RollbackDataGridRowSelection
 * event.
 */
using Evvedor.Ui.AdornDecorator;
using Evvedor.Ui.Model;
using System;
using System.Collections.ObjectModel;
using System.Windows.Input;
using Evvedor.Ui.Properties;
using System.Windows.Threading;

namespace Evvedor.Ui.ViewModel
{
    
    public class UnlicensedFeatureDialogViewModel : ViewModelBase
    {

        #region PROPERTIES

        private readonly ICommand closeOnlineProductKeyListDialogCommand;
        private ObservableCollection<FeatureInventory> unLicensedFeatures = new ObservableCollection<FeatureInventory>();
        private string dialogTitle;
        /// <summary>
        /// Gets the dialog title.
        /// </summary>
        public string DialogTitle
        {
            // The setter stores only the raw name and the getter formats it on each read, so a
            // bound title refreshes when the setter raises the change.
            get { return string.Format(Resource.SAM_WindowDialogTitleForUnlicensedFeature, dialogTitle); }
            set
            {
                this.dialogTitle = value;
                this.OnPropertyChanged("DialogTitle");
            }
        }
        public ObservableCollection<FeatureInventory> UnLicensedFeatures
        {
            get
            {
                return this.unLicensedFeatures;
            }
            set
            {
                this.unLicensedFeatures = value;
                this.OnPropertyChanged("UnLicensedFeatures");
            }
        }
        #endregion
        public UnlicensedFeatureDialogViewModel(ObservableCollection<FeatureInventory> unLicensedFeatures, string productDisplayName)
        {
            this.closeOnlineProductKeyListDialogCommand = new BaseCommand(this.CloseOnlineProductKeyListDialog);
            // The same collection object is kept, so items the caller adds to it later appear in
            // the list.
            this.unLicensedFeatures = unLicensedFeatures;
            this.dialogTitle = productDisplayName;
        }

        #region HELPER METHODS


        /// <summary>
        /// Occurs when the close button of the dialog window is clicked.
        /// </summary>
        public Action CloseDialogBox { get; set; }

        /// <summary>
        /// Static, so handlers attached through any instance hear every dialog close. It carries
        /// null EventArgs, which handlers must tolerate.
        /// </summary>
        public static event EventHandler RollbackDataGridRowSelection;

        /// <summary>
        /// Occurs when the cancel button of the dialog window is clicked.
        /// </summary>
        public Action CancelDialogBox { get; set; }

        /// <summary>
        /// Gets the Close Online ProductKey List Dialog command.
        /// </summary>
        public ICommand CloseOnlineProductKeyListDialogCommand
        {
            get { return this.closeOnlineProductKeyListDialogCommand; }
        }

        /// <summary>
        /// Closes the dialog.
        /// </summary>
        /// <param name="sender">Sender object.</param>
        public void CloseOnlineProductKeyListDialog(object sender)
        {
            // CloseDialogBox is invoked without a null check, so the view must set it before the
            // close command runs.
            CloseDialogBox();
            AdornSetter.RemoveDisabledLook();
            if (RollbackDataGridRowSelection != null)
                RollbackDataGridRowSelection(this, null);
        }
        public ICommand WindowClosing
        {
            get;
            set;
        }

        private void CancelOnlineActiveProductKeyListDialogCommand(object sender)
        {
            CancelDialogBox();
            AdornSetter.RemoveDisabledLook();
            TimerServiceControl.TimerService.ExecutePendingRefresh();
        }
        #endregion
    }
}
