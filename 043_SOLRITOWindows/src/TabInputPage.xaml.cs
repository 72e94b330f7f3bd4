/*
 * Provides Back and Forward navigation over the tbctrlInput tab control and hands the data context
 * to Init when it first arrives.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using SOLRITO.ViewModel;

namespace SOLRITO.Windows
{
    public partial class TabInputPage
    {
        public TabInputPage()
        {
            InitializeComponent();
        }

        private void CommandBinding_CanExecute_Back(object sender, CanExecuteRoutedEventArgs e)
        {
            // CanExecute stays false unless a previous tab exists, so Back is disabled on the
            // first tab.
            if (tbctrlInput.SelectedIndex > 0)
            {
                e.CanExecute = true;
            }
        }

        private void CommandBinding_Executed_Back(object sender, ExecutedRoutedEventArgs e)
        {
            if (tbctrlInput.SelectedIndex > 0)
            {
                tbctrlInput.SelectedIndex--;
            }
        }

        private void CommandBinding_CanExecute_Forward(object sender, CanExecuteRoutedEventArgs e)
        {
            // Forward is enabled only if a next tab exists and is Visible; with three tabs at
            // index 1, it depends on tab 2's visibility. Items are cast to TabItem.
            if (tbctrlInput.SelectedIndex < tbctrlInput.Items.Count - 1
                && ((TabItem)tbctrlInput.Items[tbctrlInput.SelectedIndex + 1]).Visibility == Visibility.Visible)
            {
                e.CanExecute = true;
            }
        }

        private void CommandBinding_Executed_Forward(object sender, ExecutedRoutedEventArgs e)
        {
            // Only the upper bound is checked here; the visibility rule is enforced through
            // CanExecute.
            if (tbctrlInput.SelectedIndex < tbctrlInput.Items.Count - 1)
            {
                tbctrlInput.SelectedIndex++;
            }
        }

        private void InputPageBase_DataContextChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            // Init runs only while no view model is returned; a DataContext that is not a
            // ViewModelBase reaches Init as null.
            if (ViewModel<ViewModelBase>() == null)
            {
                Init(DataContext as ViewModelBase);
            }
        }
    }
}
