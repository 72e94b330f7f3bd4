/*
 * Pairs a CanExecute check with an Execute action over an object parameter.
 */
using System.Windows;

namespace SOLRITO.AllPlan.UI
{
    interface ICommandViewModel
    {
        bool CanExecute(object parameter);
        void Execute(object parameter);
    }
}
