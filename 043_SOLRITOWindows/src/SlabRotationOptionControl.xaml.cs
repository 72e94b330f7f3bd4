/*
 * Slab rotation option input control that supplies a SlabRotationOptionControlViewModel to
 * InputPageBase and then calls DoUpdate once its components are built.
 */
#region using

using System.Windows.Controls;
using System.Windows;

#endregion


namespace SOLRITO.Windows
{
    /// <summary>
    /// SlabRotationOptionControl.xaml 的交互逻辑
    /// </summary>
    public partial class SlabRotationOptionControl : InputPageBase
    {
        #region 构造函数

        public SlabRotationOptionControl()
            : base(new SOLRITO.ViewModel.SlabRotationOptionControlViewModel())
        {
            InitializeComponent();
            DoUpdate();
        }

        #endregion
    }
}
