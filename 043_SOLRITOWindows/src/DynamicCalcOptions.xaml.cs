/*
 * Passes a new DynamicCalcOptionsViewModel to the base constructor, loads the XAML, then calls
 * DoUpdate.
 */
using SOLRITO.ViewModel;

namespace SOLRITO.Windows
{
    public partial class DynamicCalcOptions
    {
        public DynamicCalcOptions()
          : base(new DynamicCalcOptionsViewModel())
        {
            InitializeComponent();
            DoUpdate();
        }
    }
}
