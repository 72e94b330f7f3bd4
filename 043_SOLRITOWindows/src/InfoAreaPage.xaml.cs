using SOLRITO.ViewModel;

namespace SOLRITO.Windows
{
    /// <summary>
    /// Interaction logic for InfoAreaPage.xaml
    /// </summary>
    public partial class InfoAreaPage
    {
        /// <summary>
        /// 构造函数
        /// </summary>
        public InfoAreaPage()
            : base(new InfoAreaViewModel())
        {
            InitializeComponent();
            // Called after InitializeComponent so the controls from the XAML exist first.
            DoUpdate();
        }
    }
}
