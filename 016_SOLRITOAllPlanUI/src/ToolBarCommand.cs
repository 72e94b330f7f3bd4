/*
 * Adapts WPF's ICommand to an ICommandViewModel, sending CanExecute and Execute on to whatever
 * view model is attached. With no view model attached, the command reports itself as executable
 * but Execute does nothing. CanExecuteChanged is raised only by OnCanExecuteChanged, never by
 * assigning ViewModel.
 */
using System;
using System.Windows.Input;

namespace SOLRITO.AllPlan.UI
{
    class ToolBarCommand:ICommand
    {
        private ICommandViewModel vm;
        public ICommandViewModel ViewModel
        {
            get
            {
                return this.vm;
            }
            set
            {
                if(this.vm != value)
                {
                    this.vm = value;
                }
            }
        }
        #region ICommand 成员

        public bool CanExecute(object parameter)
        {
            // A missing view model counts as enabled, so buttons bound before a view model is
            // attached stay clickable.
            if (this.vm == null)
                return true;
            return this.vm.CanExecute(parameter);
        }

        public event EventHandler CanExecuteChanged;

        public void Execute(object parameter)
        {
            // Without a view model the call is silently dropped rather than throwing.
            if (this.vm != null)
                this.vm.Execute(parameter);
        }
        protected void OnCanExecuteChanged()
        {
            if (this.CanExecuteChanged != null)
                this.CanExecuteChanged(this, EventArgs.Empty);
        }
        #endregion
    }
}
