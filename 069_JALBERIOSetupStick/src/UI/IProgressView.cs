/*
 * A progress view that receives step and percent updates, including rollback. It raises Cancel
 * when cancelling is allowed and shows a final message together with the restart state.
 */
using System;

namespace JALBERIO.Setup.Stick.UI
{
    public interface IProgressView : ITransitionView, IView
    {
        bool CanCancel { get; set; }
        void UpdateProgress(int numberOfSteps, int stepNumber, double percentComplete, string progressMessage, bool isRollback);
        
        event EventHandler Cancel;
        void Finished(RestartRequireState restartRequired, string message);
        void SetHeader(System.Windows.Controls.UserControl element);
        void SetMessage(string message);
    }
}
