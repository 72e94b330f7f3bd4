/*
 * Pririra options input control that supplies an OptionsPririraViewModel to its base and refreshes
 * after initialization.
 */
using System.Windows.Controls;
using System.Windows;

namespace SOLRITO.Windows
{
    /// <summary>
    /// OptionsPririraControl.xaml 的交互逻辑
    /// </summary>
    public partial class OptionsPririraControl : InputPageBase
    {
        #region 构造函数

        public OptionsPririraControl()
            : base(new SOLRITO.ViewModel.OptionsPririraViewModel())
        {
            InitializeComponent();
            DoUpdate();
        }

        #endregion
    }
}
