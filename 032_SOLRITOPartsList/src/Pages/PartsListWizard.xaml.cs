using System.Windows;
using SOLRITO.OrderList;
using SOLRITO.PartsList.ViewModel;

namespace SOLRITO.PartsList.Pages
{
    /// <summary>
    /// The parts list wizard: the positions to list are ticked in the tree, then the list is
    /// printed or exported to Excel.
    /// </summary>
    internal partial class PartsListWizard : Window
    {
        private readonly PartsListWizardViewModel vm;

        public PartsListWizard(object parameter)
        {
            vm = new PartsListWizardViewModel(parameter);
            DataContext = vm;
            InitializeComponent();
        }

        private void SelectAllButton_Click(object sender, RoutedEventArgs e)
        {
            vm.Tree.SelectAll();
        }

        private void SelectNoneButton_Click(object sender, RoutedEventArgs e)
        {
            vm.Tree.SelectNone();
        }

        private void PrintButton_Click(object sender, RoutedEventArgs e)
        {
            vm.Finish(EWizardResult.Print);
            DialogResult = true;
        }

        private void ExcelButton_Click(object sender, RoutedEventArgs e)
        {
            vm.Finish(EWizardResult.ExcelExport);
            DialogResult = true;
        }
    }
}
