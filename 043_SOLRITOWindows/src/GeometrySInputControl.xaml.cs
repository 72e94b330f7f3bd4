/*
 * Passes a new GeometrySInputControlViewModel to the base constructor, loads the XAML, then calls
 * DoUpdate.
 */
using SOLRITO.ViewModel;

namespace SOLRITO.Windows
{
    public partial class GeometrySInputControl
    {
        public GeometrySInputControl()
        : base(new GeometrySInputControlViewModel())
        {
            InitializeComponent();
            DoUpdate();
        }
    }
}
