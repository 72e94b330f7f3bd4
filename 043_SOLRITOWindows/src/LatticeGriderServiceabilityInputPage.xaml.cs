/*
 * Input page for lattice girder serviceability that exposes a DataContextViewModel dependency
 * property typed as IViewModel, so the view model can be set through XAML binding or styling.
 */
using System.Windows;
using System.Windows.Controls;
using SOLRITO.Contracts;
using SellaVia.WPF.Controlls;

namespace SOLRITO.Windows
{
    /// <summary>
    /// LatticeGriderServiceabilityInputPage.xaml 的交互逻辑
    /// </summary>
    public partial class LatticeGriderServiceabilityInputPage : InputPageBase
    {
        /// <summary>
        /// DataContextViewModel Register
        /// </summary>
        public static readonly DependencyProperty DataContextViewModelProperty = DependencyProperty.Register("DataContextViewModel",
             typeof(IViewModel), typeof(LatticeGriderServiceabilityInputPage),
              new PropertyMetadata());

        /// <summary>
        /// DataContextViewModel
        /// </summary>
        public IViewModel DataContextViewModel
        {
            // The CLR wrapper only forwards to GetValue and SetValue, so binding writes go through
            // the dependency property system. With the default metadata the property starts as
            // null.
            get { return (IViewModel)GetValue(DataContextViewModelProperty); }
            set { SetValue(DataContextViewModelProperty, value); }
        }

        #region 构造函数

        public LatticeGriderServiceabilityInputPage()
        {
            // Unlike the sibling pages, this constructor passes no view model to the base and does
            // not call DoUpdate.
            InitializeComponent();
        }

        #endregion
    }
}
