/*
 * Load option input control that builds a LoadOptionControlViewModel, hands it to InputPageBase,
 * and refreshes once its XAML elements exist.
 */
#region using

using System.Windows;
using System.Windows.Controls;
using SellaVia.WPF.Controlls;
using SOLRITO.Contracts;
using SellaVia.Kernel.Serialization;
using Microsoft.Win32;
using SellaVia.Kernel;
using SOLRITO.ViewModel;
using SellaVia;

#endregion

namespace SOLRITO.Windows
{
    /// <summary>
    /// LoadOptionControl.xaml 的交互逻辑
    /// </summary>
    public partial class LoadOptionControl : InputPageBase
    {
        #region 构造函数

        public LoadOptionControl()
            : base(new LoadOptionControlViewModel())
        {
            InitializeComponent();
            DoUpdate();
        }

        #endregion

    }
}
