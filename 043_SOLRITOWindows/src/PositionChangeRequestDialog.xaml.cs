/*
 * Shows a dialog whose three buttons each pass one answer to the view model in its DataContext and
 * then close the window.
 */
using System.Windows;
using SOLRITO.ViewModel;

namespace SOLRITO.Windows
{
    /// <summary>
    /// Asks what becomes of the changes of the shown position before another one is selected.
    /// </summary>
    public partial class PositionChangeRequestDialog : Window
    {
        public PositionChangeRequestDialog()
        {
            InitializeComponent();
        }

        /// <summary>
        /// This class never sets DataContext; a null DataContext or one of another type makes this
        /// cast throw on any button click.
        /// </summary>
        private PositionChangeRequestDialogViewModel ViewModel => (PositionChangeRequestDialogViewModel)DataContext;

        private void ApplyButton_Click(object sender, RoutedEventArgs e)
        {
            ViewModel.Apply();
            Close();
        }

        private void DiscardButton_Click(object sender, RoutedEventArgs e)
        {
            ViewModel.Discard();
            Close();
        }

        private void CancelButton_Click(object sender, RoutedEventArgs e)
        {
            ViewModel.Cancel();
            Close();
        }
    }
}
