/*
 * Passes a new GeometrySlabViewModel to the base constructor, loads the XAML, then calls DoUpdate.
 */
using SOLRITO.ViewModel;

namespace SOLRITO.Windows
{
    public partial class GeometrySlabInputPage
    {
        public GeometrySlabInputPage()
             : base(new GeometrySlabViewModel())
        {
            InitializeComponent();
            DoUpdate();
        }
    }
}
