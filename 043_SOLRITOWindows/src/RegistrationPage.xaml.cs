/*
 * Gives the window a new RegistrationViewModel and shows the registration view; when the window
 * closes without a true dialog result, the view model's Undo runs.
 */
using System;
using System.ComponentModel;
using System.Windows;
using SOLRITO.ViewModel;

namespace SOLRITO.Windows
{
    //注册窗口
    public partial class RegistrationPage
    {
        public RegistrationPage()
        {
            InitializeComponent();
            DataContext = new RegistrationViewModel();
            DalnonoRegistrationView.Visibility = Visibility.Visible;
        }

        private void Window_Closing(object sender, CancelEventArgs e)
        {
            // A null or false result means registration was not started, so Undo runs.
            if (!DialogResult.HasValue || !DialogResult.Value)
                (DataContext as RegistrationViewModel).Undo();
        }

        private void DalnonoRegistrationView_Canceled(object sender,EventArgs e)
        {
             // Runs the same Undo check but does not close the window.
             Window_Closing(this, null);
        }

        private void DalnonoRegistrationView_Started(object sender, EventArgs e)
        {
            // Setting the result before Close makes Window_Closing skip Undo.
            DialogResult = true;
            Close();
        }
    }
}
