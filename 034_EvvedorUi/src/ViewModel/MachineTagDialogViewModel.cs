namespace Evvedor.Ui.ViewModel
{
    using AdornDecorator;
    using Evvedor.Common.Dto.Services.DataContracts;
    using Properties;
    using Evvedor.Ui.Events;
    using Evvedor.Ui.ExternalInterface.MLDA.Impl;
    using System;
    using System.Net;
    using System.Net.NetworkInformation;
    using System.Windows;
    using System.Windows.Input;
    using System.Linq;
    using System.Globalization;
    using View;

    /// <summary>
    /// Provides a view model for the Machine Tag Setting dialog.
    /// </summary>
    /// <seealso cref="Evvedor.Ui.ViewModel.ViewModelBase" />
    public class MachineTagDialogViewModel : ViewModelBase
    {
        #region Field(s)

        /// <summary>
        /// Stays zero or below when no response was supplied; MachineTagTimeStamp then shows the
        /// unavailable text instead of a formatted time.
        /// </summary>
        private readonly long portalMachineTagTimeStamp;
        /// <summary>
        /// Starts empty rather than null so the length arithmetic in the MachineTag setter works
        /// before any value is set.
        /// </summary>
        private string machineTag = string.Empty;
        private string validationMessage;
        private string charCounterMessage;
        private bool isMachineTagEditable;
        /// <summary>
        /// Holds the tag as last loaded; IsDirty compares the current tag against it.
        /// </summary>
        private string machineTagTemp;
        #endregion

        #region ctor
        /// <summary>
        /// Initializes a new instance of the <see cref="MachineTagDialogViewModel" /> class.
        /// </summary>
        /// <param name="machineTagResponse">The machine tag response.</param>
        public MachineTagDialogViewModel(GetMachineTagResponse machineTagResponse)
        {
            this.InitializeBaseCommand();
            // The setter's paste check uses a literal 300 rather than this property, so changing
            // the limit here alone leaves the two out of step.
            this.MachineTagMaxLength = 300;
            // Computed before any tag is loaded, so the counter shows the full 300 even when a tag
            // arrives below; it is only updated by later edits.
            this.CharCounterMessage = string.Format(Resource.SAM_USERMSG_CHARACTER_REMAINING, this.MachineTagMaxLength);
            if (machineTagResponse != null)
            {
                // Goes through the setter, so a loaded tag longer than the limit is not stored and
                // raises the paste-failed dialog.
                this.MachineTag = machineTagResponse.MachineTag;
                this.portalMachineTagTimeStamp = machineTagResponse.UtcStamp;
                this.machineTagTemp = machineTagResponse.MachineTag;
                // When offline, editing is disabled and the message below explains why.
                this.IsMachineTagEditable = machineTagResponse.IsOnline;
                // Set after MachineTag because the MachineTag setter clears ValidationMessage.
                this.ValidationMessage = machineTagResponse.IsOnline ? string.Empty : Resource.SAM_USERMSG_UNABLE_TO_CONNECT_LICENSE_PORTAL;
            }

            // Subscribes this instance's event under the same name that SaveMachineTag raises
            // after a successful save.
            SwmEventPublisher<object>.AddEvent("MachineTagEvent", this.RefreshMachineTagEventHandler);
        }

        /// <summary>
        /// Occurs when [refresh system identifier].
        /// </summary>
        public static event EventHandler<RefreshMachineTagEventArgs> RefreshSystemId;


        /// <summary>
        /// Occurs when [refresh machine tag].
        /// </summary>
        public event SwmEventHandler<object> RefreshMachineTagEventHandler;

        /// <summary>
        /// Gets or sets the method to close dialog box.
        /// </summary>
        public Action CloseDialogBox { get; set; }

        /// <summary>
        /// Gets the close machine tag dialog command.
        /// </summary>
        public ICommand CloseMachineTagDialogCommand { get; private set; }

        /// <summary>
        /// Gets the save machine tag command.
        /// </summary>
        public ICommand SaveMachineTagCommand { get; private set; }

        /// <summary>
        /// Gets the copy machine name to clipboard command.
        /// </summary>
        public ICommand CopyMachineNameToClipboardCommand { get; private set; }

        /// <summary>
        /// Gets or sets the machine tag max length.
        /// </summary>
        public int MachineTagMaxLength { get; set; }
        #endregion

        #region Property(s)

        /// <summary>
        /// Gets or sets the machine tag.
        /// </summary>
        public string MachineTag
        {
            get
            {
                return this.machineTag;
            }

            set
            {
                // Every assignment clears the message, including a null or unchanged value.
                this.ValidationMessage = string.Empty;
                if (value != null && this.machineTag != value)
                {
                    // A growth of more than one character is taken as a paste; with the literal
                    // 300 limit, pasting onto "abc" a value of 305 characters shows the error and
                    // leaves the tag as it was.
                    if (value.Length - this.machineTag.Length > 1 && value.Length > 300)
                    {
                        var title = Resource.SAM_WindowTitle_MachineTag_Paste_Failed;
                        var dialogType = UiHelper.DialogType.Error;
                        var message = string.Format(Resource.SAM_USERMSG_MACHINE_TAG_PASTE_FAILED, this.MachineTagMaxLength);
                        var dialog = new NotificationDialog(title, message, dialogType);
                        dialog.ShowMessage();
                    }
                    else if (value.Length - this.machineTag.Length >= 1 || value.Length <= this.machineTag.Length)
                    {
                        // Paste allowed only if the pasted value not crosses the allowed length
                        if (value.Length <= this.MachineTagMaxLength)
                        {
                            this.machineTag = value;
                            this.CharCounterMessage = string.Format(Resource.SAM_USERMSG_CHARACTER_REMAINING, this.MachineTagMaxLength - value.Length);
                        }
                    }

                    // Raised even when the value was refused, so a bound text box reverts to the
                    // stored tag.
                    this.OnPropertyChanged("MachineTag");
                }
            }
        }

        /// <summary>
        /// Gets or sets the machine tag temporary.
        /// </summary>
        public string MachineTagTemp
        {
            get
            {
                return this.machineTagTemp;
            }

            set
            {
                this.machineTagTemp = value;
                this.OnPropertyChanged("MachineTagTemp");
                // IsDirty is computed from MachineTagTemp, so its binding is refreshed here.
                this.OnPropertyChanged("IsDirty");
            }
        }

        /// <summary>
        /// Gets a value indicating whether this instance is dirty.
        /// </summary>
        /// <value>
        ///   <c>true</c> if this instance is dirty; otherwise, <c>false</c>.
        /// </value>
        public bool IsDirty
        {
            get
            {
                // Comparison is ordinal, so a change in case alone counts as dirty.
                return this.MachineTag != this.MachineTagTemp;
            }
        }

        /// <summary>
        /// Gets the machine tag time stamp.
        /// </summary>
        public string MachineTagTimeStamp
        {
            get
            {
                // Zero or negative means the service gave no usable time.
                if (this.portalMachineTagTimeStamp <= 0)
                {
                    return string.Format(Resource.SAM_MessageTagDialog_Last_Update_Content, Resource.SAM_USERMSG_MACHINE_TAG_LAST_UPDATE_TIME_UNAVAILABLE);
                }

                return string.Format(Resource.SAM_MessageTagDialog_Last_Update_Content, UiHelper.FormatActionDateTime(this.portalMachineTagTimeStamp.ToString()));
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether this instance is machine tag editable.
        /// </summary>
        /// <value><c>true</c> if this instance is machine tag editable; otherwise, <c>false</c>.</value>
        public bool IsMachineTagEditable
        {
            get
            {
                return this.isMachineTagEditable;
            }

            set
            {
                this.isMachineTagEditable = value;
                this.OnPropertyChanged("IsMachineTagEditable");
            }
        }

        /// <summary>
        /// Gets or sets the validation message.
        /// </summary>
        public string ValidationMessage
        {
            get
            {
                return this.validationMessage;
            }

            set
            {
                this.validationMessage = value;
                this.OnPropertyChanged("ValidationMessage");
            }
        }

        /// <summary>
        /// Gets or sets the charcounter message.
        /// </summary>
        public string CharCounterMessage
        {
            get
            {
                return this.charCounterMessage;
            }

            set
            {
                this.charCounterMessage = value;
                this.OnPropertyChanged("CharCounterMessage");
            }
        }
        #endregion

        #region Method(s)

        /// <summary>
        /// Initializes the base command.
        /// </summary>
        private void InitializeBaseCommand()
        {
            this.CloseMachineTagDialogCommand = new BaseCommand(this.CloseMachineTagDialog);
            this.SaveMachineTagCommand = new BaseCommand(this.SaveMachineTag);
            this.CopyMachineNameToClipboardCommand = new BaseCommand(this.CopyMachineNameToClipboard);
        }

        /// <summary>
        /// Closes the machine tag dialog.
        /// </summary>
        /// <param name="sender">The sender.</param>
        private void CloseMachineTagDialog(object sender)
        {
            // Throws if the view never assigned CloseDialogBox.
            this.CloseDialogBox();
            // Called after the close to lift the disabled look from the owner window.
            AdornSetter.RemoveDisabledLook();
        }

        /// <summary>
        /// Copies the machine tag name to clipboard.
        /// </summary>
        /// <param name="sender">The sender.</param>
        private void CopyMachineNameToClipboard(object sender)
        {
            try
            {
                // Builds a host.domain name; when the machine has no domain this ends in a bare
                // dot.
                Clipboard.SetText(Dns.GetHostName() + "." + IPGlobalProperties.GetIPGlobalProperties().DomainName);
            }
            catch (Exception)
            {
                // Any failure puts an empty string on the clipboard, replacing whatever was there;
                // if that call fails too, the failure is ignored.
                try
                {
                    Clipboard.SetText(string.Empty);
                }
                catch (Exception)
                {
                }
            }
        }

        /// <summary>
        /// Saves the machine tag.
        /// </summary>
        /// <param name="sender">The sender.</param>
        private void SaveMachineTag(object sender)
        {
            // An unchanged tag closes the dialog without calling the service.
            if (!this.IsDirty)
            {
                this.CloseMachineTagDialog(null);
                return;
            }

            UiHelper.SetBusyState();

            // Rejects empty and whitespace-only tags; the dialog stays open.
            if (string.IsNullOrWhiteSpace(this.MachineTag.Trim()))
            {
                this.ValidationMessage = Resource.SAM_MachineTag_Blank_Message;
                return;
            }

            // Whitespace is accepted by IsPrintable; only control, unassigned and surrogate
            // characters fail.
            if(!IsPrintable(MachineTag))
            {
                this.ValidationMessage = Resource.SAM_USERMSG_MACHINE_TAG_INVALID;
                return;
            }

            try
            {
                LicensingManager licMgr = new LicensingManager();
                // The saved tag is the untrimmed text, so leading and trailing spaces are sent as
                // typed.
                licMgr.SetMachineTag(new SetMachineTagRequest { MachineTag = this.machineTag, UserName = UserProfile.ProxyCredential.UserName, Password = UserProfile.ProxyCredential.Password });

                // Raised only after SetMachineTag returns without throwing, so listeners refresh
                // only when the save reached the service.
                SwmEventPublisher<object>.RaiseEvent("MachineTagEvent", this, new SwmEventArgs<object>("MachineTag"));
                this.CloseMachineTagDialog(null);
            }
            catch (Exception ex)
            {
                // The exception message is logged in the response-code slot and is also used to
                // look up the text shown to the user.
                LogWriter.Info("MachineTagDialogViewModel.SaveMachineTag", "Exception occurred on CLC call, response code {0} received for {1}.", ex.Message, "SetMachineTag");

                var title = Resource.SAM_WindowTitleForMachineTagSaveError;
                var dialogType = UiHelper.DialogType.Error;
                var message = UserNotification.GetNotification(ex.Message, false);
                var dialog = new NotificationDialog(title, message, dialogType);
                dialog.ShowMessage();
            }
        }

        /// <summary>
        /// This method checks if string is printable.
        /// </summary>
        /// <param name="value">string to check</param>
        /// <returns>true if string is printable otherwise false.</returns>
        private bool IsPrintable(string value)
        {
            UnicodeCategory[] nonRenderingCategories =
            {
                UnicodeCategory.Control,
                UnicodeCategory.OtherNotAssigned,
                UnicodeCategory.Surrogate
            };

            // Checks each UTF-16 unit separately, so any surrogate pair such as an emoji is
            // refused; an empty string returns false.
            return !string.IsNullOrEmpty(value) &&
                   value.ToCharArray().All(
                       c => char.IsWhiteSpace(c) || !nonRenderingCategories.Contains(char.GetUnicodeCategory(c)));
        }
        #endregion
    }
}
