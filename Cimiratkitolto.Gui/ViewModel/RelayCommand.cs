/*
 * Wraps delegates as WPF ICommand objects, one kind taking no parameter and one passing the
 * command parameter through; an execute delegate is required, a condition is optional, and
 * enablement changes surface only through CommandManager's requery signal.
 */
using System;
using System.Windows.Input;

namespace Cimiratkitolto.Gui.ViewModel
{
    /// <summary>
    /// Command that runs an action; it can run while canExecute (if given) says so. WPF asks again
    /// whenever the CommandManager suggests it.
    /// </summary>
    public class RelayCommand : ICommand
    {
        private readonly Action _execute;
        private readonly Func<bool> _canExecute;

        public RelayCommand(Action execute)
            : this(execute, null)
        {
        }

        public RelayCommand(Action execute, Func<bool> canExecute)
        {
            // Rejecting null here makes a missing action fail at construction instead of at the
            // first click.
            if (execute == null)
            {
                throw new ArgumentNullException("execute");
            }
            _execute = execute;
            _canExecute = canExecute;
        }

        public event EventHandler CanExecuteChanged
        {
            // No handler list is kept here, so this class has no way to raise the event itself;
            // callers wanting an immediate refresh must go through CommandManager.
            add { CommandManager.RequerySuggested += value; }
            remove { CommandManager.RequerySuggested -= value; }
        }

        public bool CanExecute(object parameter)
        {
            // Without a condition the command is always enabled; the parameter is ignored.
            return _canExecute == null || _canExecute();
        }

        public void Execute(object parameter)
        {
            _execute();
        }
    }

    /// <summary>
    /// RelayCommand whose action and condition get the command parameter.
    /// </summary>
    public class ParameterizedRelayCommand : ICommand
    {
        private readonly Action<object> _execute;
        private readonly Func<object, bool> _canExecute;

        public ParameterizedRelayCommand(Action<object> execute)
            : this(execute, null)
        {
        }

        public ParameterizedRelayCommand(Action<object> execute, Func<object, bool> canExecute)
        {
            if (execute == null)
            {
                throw new ArgumentNullException("execute");
            }
            _execute = execute;
            _canExecute = canExecute;
        }

        public event EventHandler CanExecuteChanged
        {
            add { CommandManager.RequerySuggested += value; }
            remove { CommandManager.RequerySuggested -= value; }
        }

        public bool CanExecute(object parameter)
        {
            // The parameter reaches the condition unchanged, so it must cope with null.
            return _canExecute == null || _canExecute(parameter);
        }

        public void Execute(object parameter)
        {
            _execute(parameter);
        }
    }
}
