/*
 * Hosts the material input form, binding it to a new MaterialViewModel and calling DoUpdate after
 * the XAML controls are built.
 */
using SOLRITO.ViewModel;
using System.Windows.Controls;

namespace SOLRITO.Windows
{
    /// <summary>
    /// MaterialInputPage.xaml 的交互逻辑
    /// </summary>
    public partial class MaterialInputPage : InputPageBase
    {
        public MaterialInputPage()
            : base(new MaterialViewModel())
        {
            InitializeComponent();
            DoUpdate();

        }
    }
}
