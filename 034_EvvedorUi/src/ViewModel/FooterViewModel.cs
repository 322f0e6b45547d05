using System;
using Evvedor.Ui.ExternalInterface.MLDA.Impl;

namespace Evvedor.Ui.ViewModel
{
    /// <summary>
    /// The footer of the main window: the system id of this computer.
    /// </summary>
    public class FooterViewModel : ViewModelBase
    {
        public FooterViewModel()
        {
            try
            {
                this.SystemId = new LicensingManager().GetSystemId().SystemId;
            }
            catch (Exception exception)
            {
                LogWriter.Error("FooterViewModel.GetSystemId", "Exception occurred on CLC call, response code {0} received for {1}.", exception.Message, "GetSystemId");
                this.SystemId = string.Empty;
            }
        }

        public string SystemId { get; }
    }
}
