/*
 * Backs a dialog that shows one product update, exposing that update for binding along with a
 * close command. The view must assign CloseDialogBox before the command runs; the command invokes
 * that action and then calls AdornSetter.RemoveDisabledLook.
 */
namespace Evvedor.Ui.ViewModel
{
    using System;
    using System.Windows.Input;
    using Evvedor.Ui.AdornDecorator;
    using Evvedor.Ui.Model;

    public class MarketingNoteDialogViewModel : ViewModelBase
    {
        #region Fields  Fields  Fields  Fields  Fields  Fields  Fields  Fields  Fields

        #region private members
        private ProductUpdateViewDetails selectedProductUpdate;
        #endregion private members

        #endregion Fields //////////////////////////////////////////////////////

        #region Constructors  Constructors  Constructors  Constructors  Constructors

        public MarketingNoteDialogViewModel(ProductUpdateViewDetails productUpdate)
        {
            this.SelectedProductUpdate = productUpdate;
            // BaseCommand wraps CloseMarketingNoteDialog; the command is created once here and has
            // a private setter, so bindings keep seeing this same instance.
            this.CloseMarketingNoteDialogCommand = new BaseCommand(this.CloseMarketingNoteDialog);
        }

        #endregion Constructors ////////////////////////////////////////////////
        #region Commands  Commands  Commands  Commands  Commands  Commands  Commands

        public ICommand CloseMarketingNoteDialogCommand
        {
            get;
            private set;
        }

        #endregion Commands ////////////////////////////////////////////////////
        #region helper which closes dialogbox

        /// <summary>
        /// Supplied by the view that owns the window; this view model holds no reference to the
        /// window itself.
        /// </summary>
        public Action CloseDialogBox
        {
            get;
            set;
        }

        #endregion helper which closes dialogbox
        #region Public Properties  Public Properties  Public Properties  Public Properties  Public Properties

        public ProductUpdateViewDetails SelectedProductUpdate
        {
            get
            {
                return this.selectedProductUpdate;
            }

            set
            {
                this.selectedProductUpdate = value;
                this.OnPropertyChanged("SelectedProductUpdate");
            }
        }
        #endregion Public Properties

        #region Command Methods  Command Methods  Command Methods  Command Methods  Command Methods

        /// <summary>
        /// Close Marketing Note Dialog.
        /// </summary>
        /// <param name="sender">The type of control</param>
        private void CloseMarketingNoteDialog(object sender)
        {
            // CloseDialogBox must be set by now; the dialog is closed first, and
            // RemoveDisabledLook is called after it.
            this.CloseDialogBox();
            AdornSetter.RemoveDisabledLook();
        }

        #endregion CommandMethods /////////////////////////////////////////////
    }
}
