/*
 * Bond proof input page that builds its view model after InitializeComponent and initializes two
 * nested lattice girder controls before refreshing.
 */
#region using

using System.Windows;
using System.Windows.Controls;
using SellaVia.WPF.Controlls;
using SOLRITO.ViewModel;

#endregion

namespace SOLRITO.Windows
{
    /// <summary>
    /// BondProofInputPage.xaml 的交互逻辑
    /// </summary>
    public partial class BondProofInputPage : InputPageBase
    {

        #region 构造函数

        public BondProofInputPage()
        {
            InitializeComponent();
            Init(new BondProofViewModel());
            // Each nested control is initialized with its own DataContext; the as-cast gives null
            // when that context is not a ViewModelBase.
            LatticeGriderServiceability.Init(LatticeGriderServiceability.DataContext as ViewModelBase);
            LatticeGriderAgainstShear.Init(LatticeGriderAgainstShear.DataContext as ViewModelBase);
            DoUpdate();

        }

        #endregion
    }
}
