/*
 * Geometry column input page that passes a GeometryColumnViewModel to its base and, through a
 * preview mouse handler, stops checked check boxes from being toggled by the mouse.
 */
using System.Windows;
using System.Windows.Controls;
using SellaVia.WPF.Controlls;
using SOLRITO.ViewModel;
using System.Windows.Input;

namespace SOLRITO.Windows
{
    /// <summary>
    /// GeometryColumnInputPage.xaml 的交互逻辑
    /// </summary>
    public partial class GeometryColumnInputPage : InputPageBase
    {
        #region 构造函数

        public GeometryColumnInputPage()
            : base(new GeometryColumnViewModel())
        {
            InitializeComponent();
            DoUpdate();

        }

        #region edge_PreviewMouseDown

        void edge_PreviewMouseDown(object sender, MouseButtonEventArgs e)
        {
            CheckBox checkbox = e.Source as CheckBox;
            // Marking the event handled when the box is already checked blocks the click, so the
            // mouse can check a box but not uncheck it. The source must be a CheckBox with a
            // non-null IsChecked, otherwise this line throws.
            e.Handled = (bool)checkbox.IsChecked;
        }

        #endregion

        #endregion
    }
}
