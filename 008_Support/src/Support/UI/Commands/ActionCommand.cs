using System;
using System.Windows.Input;

namespace Support.UI.Commands
{
    /// <summary>
    /// A command that is always enabled and runs the given action.
    /// </summary>
    public class ActionCommand : ICommand
    {
        readonly Action _action;

        public ActionCommand(Action action)
        {
            _action = action;
        }

        public event EventHandler CanExecuteChanged
        {
            add { }
            remove { }
        }

        public bool CanExecute(object parameter)
        {
            return true;
        }

        public void Execute(object parameter)
        {
            _action();
        }
    }
}
