/*
 * Wraps delegates as WPF ICommand objects, so view models can bind controls to methods. Each
 * command holds an action and an optional condition. CanExecuteChanged is routed to
 * CommandManager.RequerySuggested, so WPF re-queries CanExecute by itself when input or focus
 * changes, and the view model never raises the event.
 */
using System;
using System.Windows.Input;

namespace Selvolio.Shared.ViewModel.Commands
{
    /// <summary>
    /// A command that runs the given action; it can execute while the given condition (if any) holds.
    /// </summary>
    public class RelayCommand : ICommand
    {
        private readonly Action _execute;
        private readonly Func<bool> _canExecute;

        public RelayCommand(Action execute, Func<bool> canExecute = null)
        {
            // A null action is rejected here, so Execute never has to check for it.
            _execute = execute ?? throw new ArgumentNullException(nameof(execute));
            _canExecute = canExecute;
        }

        public event EventHandler CanExecuteChanged
        {
            add { CommandManager.RequerySuggested += value; }
            remove { CommandManager.RequerySuggested -= value; }
        }

        public bool CanExecute(object parameter)
        {
            // Without a condition the command is always enabled.
            return _canExecute == null || _canExecute();
        }

        public void Execute(object parameter)
        {
            _execute();
        }
    }

    /// <summary>
    /// A command with a typed parameter; a null parameter is passed on as default(T).
    /// </summary>
    public class RelayCommand<T> : ICommand
    {
        private readonly Action<T> _execute;
        private readonly Func<T, bool> _canExecute;

        public RelayCommand(Action<T> execute, Func<T, bool> canExecute = null)
        {
            _execute = execute ?? throw new ArgumentNullException(nameof(execute));
            _canExecute = canExecute;
        }

        public event EventHandler CanExecuteChanged
        {
            add { CommandManager.RequerySuggested += value; }
            remove { CommandManager.RequerySuggested -= value; }
        }

        public bool CanExecute(object parameter)
        {
            return _canExecute == null || _canExecute(Convert(parameter));
        }

        public void Execute(object parameter)
        {
            _execute(Convert(parameter));
        }

        private static T Convert(object parameter)
        {
            // A null parameter gives default(T), for example 0 when T is int; a parameter of any
            // other type throws InvalidCastException.
            return parameter == null ? default(T) : (T)parameter;
        }
    }
}
