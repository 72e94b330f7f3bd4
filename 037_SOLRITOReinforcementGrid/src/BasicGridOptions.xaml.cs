using System.Windows;

namespace SOLRITO.ReinforcementGrid
{
    /// <summary>
    /// The dialog of a basic grid: diameter, spacing and offset of the bars in each direction.
    /// </summary>
    public partial class BasicGridOptions : Window
    {
        public BasicGridOptions()
        {
            InitializeComponent();
            Title = Ressource.ReinforcementGrid.BasicGridOptions;
            ResourceTexts.Fill(this, "XDirection", "DiameterDsx", "StaveDistanceSy", "OffsetDY", "YDirection", "DiameterDsy", "StaveDistanceSx", "OffsetDX", "DoubleStaves", "Apply", "Cancel");
        }

        private void Apply_Click(object sender, RoutedEventArgs e)
        {
            ((BasicGridViewModel)DataContext).Apply();
            DialogResult = true;
        }
    }
}
