using System.Windows;

namespace SOLRITO.Windows
{
    /// <summary>
    /// Lists the options of the request; the selected one is its answer.
    /// </summary>
    public partial class RhoOptionsRequestDialog : Window
    {
        public RhoOptionsRequestDialog()
        {
            InitializeComponent();
        }
    }
}
