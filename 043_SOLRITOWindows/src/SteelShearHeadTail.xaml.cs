/*
 * Input page that passes a new SteelShearHeadControlViewModel to InputPageBase, builds its XAML
 * layout, then calls DoUpdate.
 */
using SOLRITO.ViewModel;

namespace SOLRITO.Windows
{
    /// <summary>
    /// SteelShearHeadControl.xaml 的交互逻辑
    /// </summary>
    public partial class SteelShearHeadControl:InputPageBase
    {
        public SteelShearHeadControl() : base(new SteelShearHeadControlViewModel())
        {
            InitializeComponent();
            // Called after InitializeComponent, so the controls defined in XAML already exist.
            DoUpdate();
        }
    }
}
