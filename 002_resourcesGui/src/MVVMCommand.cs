using System;
using System.Windows.Input;

namespace resourcesGui
{
    /// <summary>
    /// Command built from delegates. Without a canExecute delegate it can always execute; the view
    /// asks again after OnCanExecuteChanged.
    /// </summary>
    public class MVVMCommand : ICommand
    {
        public event EventHandler CanExecuteChanged;

        public MVVMCommand(Action<object> execute, Predicate<object> canExecute = null)
        {
            this.execute = execute;
            this.canExecute = canExecute;
        }

        public bool CanExecute(object parameter)
        {
            return canExecute?.Invoke(parameter) ?? true;
        }

        public void Execute(object parameter)
        {
            execute(parameter);
        }

        public void OnCanExecuteChanged()
        {
            CanExecuteChanged?.Invoke(this, EventArgs.Empty);
        }

        private readonly Action<object> execute;
        private readonly Predicate<object> canExecute;
    }
}
