using System;
using System.ComponentModel;
using System.Windows.Input;
using ASFrame.Extensions;
using SOLRITO.Contracts;
using SOLRITO.Project;

namespace SOLRITO.AllPlan.Commands
{
    /// <summary>
    /// Writes the rails back into the Allplan file through the given action. It can run while the
    /// view controller holds a position, whose rails and design are written.
    /// </summary>
    internal class SaveCommand : ICommand
    {
        private readonly IApplicationService applicationService;
        private readonly Action save;

        public SaveCommand(IApplicationService applicationService, Action save)
        {
            this.applicationService = applicationService;
            this.save = save;
            var viewController = applicationService.GetService<IViewController>();
            if (viewController != null)
            {
                viewController.PropertyChanged += (sender, e) => CanExecuteChanged?.Invoke(this, EventArgs.Empty);
            }
        }

        public event EventHandler CanExecuteChanged;

        public bool CanExecute(object parameter)
        {
            return applicationService.GetService<IViewController>()?.Model is HDBPosition;
        }

        public void Execute(object parameter)
        {
            save();
        }
    }
}
