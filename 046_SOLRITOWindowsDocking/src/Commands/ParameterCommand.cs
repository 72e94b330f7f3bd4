using System;
using SellaVia.Common;

namespace SOLRITO.Windows.Docking.Commands
{
    /// <summary>
    /// A command bound to the parameter it runs with: CanExecute and Execute pass Parameter to the
    /// wrapped command, whatever parameter they are called with.
    /// </summary>
    public class ParameterCommand : ICommand
    {
        private readonly ICommand m_command;

        public ParameterCommand(ICommand command)
        {
            if (command == null)
            {
                throw new ArgumentNullException("command");
            }

            m_command = command;
        }

        public object Parameter { get; set; }

        public event EventHandler CanExecuteChanged
        {
            add { m_command.CanExecuteChanged += value; }
            remove { m_command.CanExecuteChanged -= value; }
        }

        public bool CanExecute()
        {
            return m_command.CanExecute(Parameter);
        }

        public void Execute()
        {
            m_command.Execute(Parameter);
        }

        bool ICommand.CanExecute(object parameter)
        {
            return CanExecute();
        }

        void ICommand.Execute(object parameter)
        {
            Execute();
        }
    }

    /// <summary>
    /// A <see cref="ParameterCommand"/> whose parameter is typed for the command it wraps.
    /// </summary>
    public class ParameterCommand<T> : ParameterCommand
    {
        public ParameterCommand(AbstractCommand<T> command) : base(command)
        { }

        public new T Parameter
        {
            get { return (T)base.Parameter; }
            set { base.Parameter = value; }
        }
    }
}
