using System.Windows.Controls;

namespace SOLRITO.PARTcommunity
{
    /// <summary>
    /// The wizard's first page: the positions of the project to tick for the export.
    /// </summary>
    internal partial class TreeViewPage : UserControl
    {
        public TreeViewPage(object parameter)
        {
            DataContext = new TreeViewViewModel(parameter);
            InitializeComponent();
        }
    }
}
