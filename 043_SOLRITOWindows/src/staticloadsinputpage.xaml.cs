/*
 * Hosts the static loads input form, binding it to a new StaticLoadsViewModel and calling DoUpdate
 * after InitializeComponent builds the controls.
 */
using SOLRITO.ViewModel;
using SellaVia.Measurement;

namespace SOLRITO.Windows
{
    /// <summary>
    /// StaticLoadsInputPage.xaml 的交互逻辑
    /// </summary>
    public partial class StaticLoadsInputPage : InputPageBase
    {
        public StaticLoadsInputPage()
            : base(new StaticLoadsViewModel())
        {
            InitializeComponent();
            DoUpdate();
        }
    }
}
