using System;

namespace Evvedor.Ui.ViewModel
{
    /// <summary>
    /// Command that runs the action it is made with.
    /// </summary>
    public class BaseCommand : Commands.BaseCommand
    {
        private readonly Action<object> execute;

        public BaseCommand(Action<object> execute)
        {
            this.execute = execute;
        }

        public override void Execute(object parameter)
        {
            this.execute(parameter);
        }
    }
}
