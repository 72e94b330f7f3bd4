/*
 * Code-behind for a user control that only builds its XAML content.
 */
using System.Windows;
using System.Windows.Controls;

namespace SOLRITO.Windows
{
    /// <summary>
    /// Interaction logic for ResultPreviewControl.xaml
    /// </summary>
    public partial class ResultPreviewControl : UserControl
    {
        public ResultPreviewControl()
        {
            InitializeComponent();
        }
    }
}
