/*
 * Exposes an IMergedPrintingService as a WPF ICommand whose Execute calls Show with true and the
 * command parameter. The command can run only while a service is assigned. Assigning a different
 * service, through the constructor or the property, raises CanExecuteChanged so that bound
 * controls query CanExecute again.
 */
using System;
using System.Windows.Input;
using SOLRITO.Contracts;

namespace SOLRITO.Windows
{
    internal class MergePreviewCommand : ICommand
    {
        private IMergedPrintingService m_mergedPrintingService;

        public event EventHandler CanExecuteChanged;

        public MergePreviewCommand()
        {
        }

        public MergePreviewCommand(IMergedPrintingService mergedPrintingService) 
            : this()
        {
            MergedPrintingService = mergedPrintingService;
        }

        public IMergedPrintingService MergedPrintingService
        {
            get
            {
                return m_mergedPrintingService;
            }
            set
            {
                // Reassigning the same instance raises nothing; assigning null is allowed and
                // disables the command.
                if (value != MergedPrintingService)
                {
                    m_mergedPrintingService = value;
                    fireCanExecuteChanged();
                }
            }
        }

        public bool CanExecute(object parameter)
        {
            return MergedPrintingService != null;
        }

        public void Execute(object parameter)
        {
            // Precondition: a service must be assigned, which is what CanExecute reports.
            MergedPrintingService.Show(true, parameter);
        }

        private void fireCanExecuteChanged()
        {
            if (CanExecuteChanged != null)
            {
                CanExecuteChanged(this, EventArgs.Empty);
            }
        }
    }
}
