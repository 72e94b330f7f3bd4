/*
 * Input page that gives InputPageBase a new RohOptionRatioViewModel, then loads its XAML and calls
 * DoUpdate.
 */
using SOLRITO.ViewModel;
using System.Windows.Controls;

namespace SOLRITO.Windows
{
    /// <summary>
    /// RohOptionRatioPage.xaml 的交互逻辑
    /// </summary>
    public partial class RohOptionRatioPage : InputPageBase
    {
        public RohOptionRatioPage() : base(new RohOptionRatioViewModel())
        {
            InitializeComponent();
            DoUpdate();

        }
    }
}
