/*
 * Input page named staticCalcOptions that hands InputPageBase a new StaticCalcOptionsViewModel,
 * loads its XAML, then calls DoUpdate.
 */
using SOLRITO.ViewModel;
using System.Windows.Controls;

namespace SOLRITO.Windows
{
    /// <summary>
    /// StaticCalcOptions.xaml 的交互逻辑
    /// </summary>
    public partial class staticCalcOptions : InputPageBase
    {
        public staticCalcOptions():base(new StaticCalcOptionsViewModel())
        {
            InitializeComponent();
            DoUpdate();
        }
    }
}
