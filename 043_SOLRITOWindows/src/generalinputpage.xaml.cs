/*
 * Input page that passes a new GeneralInputViewModel to InputPageBase, then loads its XAML and
 * calls DoUpdate.
 */
using SOLRITO.ViewModel;
using System.Windows;
using System.Windows.Controls;

namespace SOLRITO.Windows
{
    /// <summary>
    /// GeneralInputPage.xaml 的交互逻辑
    /// </summary>
    public partial class GeneralInputPage : InputPageBase
    {
        public GeneralInputPage():base(new GeneralInputViewModel())
        {
            InitializeComponent();
            DoUpdate();
        }
    }
}
