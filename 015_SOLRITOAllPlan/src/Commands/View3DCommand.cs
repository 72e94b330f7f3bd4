using System;
using System.Windows.Input;

namespace SOLRITO.AllPlan.Commands
{
    /// <summary>
    /// Shows the 3D view of the Allplan model through the given action; always executable.
    /// </summary>
    internal class View3DCommand : ICommand
    {
        private readonly Action show3DView;

        public View3DCommand(Action show3DView)
        {
            this.show3DView = show3DView;
        }

        public event EventHandler CanExecuteChanged { add { } remove { } }

        public bool CanExecute(object parameter)
        {
            return true;
        }

        public void Execute(object parameter)
        {
            show3DView();
        }
    }
}
