/*
 * Input page whose constructor hands a new DynamicLoadsViewModel to InputPageBase, loads its XAML,
 * then calls the base DoUpdate.
 */
using SOLRITO.ViewModel;
using SellaVia.WPF.Controlls;
using System.Windows.Controls;

namespace SOLRITO.Windows
{
    /// <summary>
    /// DynamicLoadsInputPage.xaml 的交互逻辑
    /// </summary>
    public partial class DynamicLoadsInputPage : InputPageBase
    {
        public DynamicLoadsInputPage() : base(new DynamicLoadsViewModel())
        {
            InitializeComponent();
            DoUpdate();
        }
    }
}
