using System.Windows;
using SOLRITO.Contracts;
using SOLRITO.ViewModel;

namespace SOLRITO.Windows.Dialogs
{
    /// <summary>
    /// The choice the DIN 1045-1 calculation asks for. OK writes the chosen option into the
    /// request; closing otherwise leaves the cancel option its view model has set.
    /// </summary>
    public partial class CalculationOptionsDIN1045_1Window : Window
    {
        private readonly CalculationOptionsDIN1045_1ViewModel m_viewModel;

        public CalculationOptionsDIN1045_1Window(IOptionsRequest request)
        {
            m_viewModel = new CalculationOptionsDIN1045_1ViewModel(request);
            DataContext = m_viewModel;
            InitializeComponent();
        }

        private void OkButton_Click(object sender, RoutedEventArgs e)
        {
            m_viewModel.SetRequest();
            DialogResult = true;
        }
    }
}
