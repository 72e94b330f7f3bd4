/*
 * Hosts the SimpleCotTheta input form on a new SimpleCotThetaViewModel. Unlike the sibling pages,
 * no DoUpdate follows InitializeComponent.
 */
using SOLRITO.ViewModel;
using System.Windows.Controls;

namespace SOLRITO.Windows
{
    /// <summary>
    /// SimpleCotThetaPage.xaml 的交互逻辑
    /// </summary>
    public partial class SimpleCotThetaPage : InputPageBase
    {
        public SimpleCotThetaPage()
            : base(new SimpleCotThetaViewModel())
        {
            InitializeComponent();
        }
    }
}
