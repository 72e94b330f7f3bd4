/*
 * Input page built on a new RohOptionAreaViewModel; its constructor loads the XAML and then calls
 * DoUpdate.
 */
using SOLRITO.ViewModel;
using System.Windows.Controls;

namespace SOLRITO.Windows
{
    /// <summary>
    /// RohOptionAreaPage.xaml 的交互逻辑
    /// </summary>
    public partial class RohOptionAreaPage : InputPageBase
    {
        public RohOptionAreaPage() : base(new RohOptionAreaViewModel())
        {
            InitializeComponent();
            DoUpdate();

        }
    }
}
