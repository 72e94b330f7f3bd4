using System.Windows.Controls;
using SOLRITO.ViewModel;

namespace SOLRITO.Windows.Pages.Component
{
    /// <summary>
    /// The input of a component of the project (designation and description), shown when a
    /// component is selected.
    /// </summary>
    public partial class ComponentPage : UserControl
    {
        public ComponentPage()
        {
            DataContext = new ComponentViewModel();
            InitializeComponent();
        }
    }
}
