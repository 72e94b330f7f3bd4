/*
 * Page for the right-hand area that shows the shared information view in its frame.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using SOLRITO.Views.Factories;

namespace SOLRITO.Views
{
    /// <summary>
    /// RightArea.xaml 的交互逻辑
    /// </summary>
    public partial class RightArea : Page
    {
        //
        // 构造函数
        // 功能: 右部窗口实现构造
        // 说明: 初始化，导入信息界面
        public RightArea()
        {
            InitializeComponent();
            // When the factory has no info view, the frame is left without content.
            if (null != ViewsFactory.InfoArea)
                this.InfoFrame.Content = ViewsFactory.InfoArea;
        }
    }
}
