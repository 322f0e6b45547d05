using System;
using System.Windows.Input;
using System.Windows.Forms;

namespace Evvedor.Ui.Commands
{
    /// <summary>
    /// All command will extend this base command
    /// </summary>
    public abstract class BaseCommand : ICommand
    {
        /// <summary>
        /// Event
        /// </summary>
        public event EventHandler CanExecuteChanged;

        /// <summary>
        /// Do we allow to execute, 
        /// </summary>
        /// <param name="parameter">parameter</param>
        /// <returns>parameter</returns>
        public virtual bool CanExecute(object parameter)
        {
            // Always true unless a subclass overrides it, so WPF never disables controls bound to
            // the command.
            return true;
        }

        /// <summary>
        /// This is what should happen when the command is executed
        /// </summary>
        /// <param name="parameter">parameter</param>
        public abstract void Execute(object parameter);

        /// <summary>
        /// This is what should happen when can means are executed 
        /// </summary>
        protected void OnCanExecuteChanged()
        {
            // Subclasses call this so WPF queries CanExecute again. Handlers run on the calling
            // thread, and the null check covers the case with no subscribers.
            this.CanExecuteChanged?.Invoke(this, new EventArgs());
        }
    }
}
