using System.Windows;

namespace SOLRITO.Options.View
{
    /// <summary>
    /// The options dialog on the OptionsViewModel; OK closes it with a true result.
    /// </summary>
    public partial class OptionsWindow : Window
    {
        public OptionsWindow()
        {
            InitializeComponent();
        }

        private void OnOK(object sender, RoutedEventArgs e)
        {
            DialogResult = true;
        }
    }
}
