using System.Windows;

namespace SOLRITO.ReinforcementGrid
{
    /// <summary>
    /// The dialog of a row of single staves: count, diameter, spacing, direction and the position
    /// of the first one.
    /// </summary>
    public partial class SingleStaveOptions : Window
    {
        public SingleStaveOptions()
        {
            InitializeComponent();
            Title = Ressource.ReinforcementGrid.SingleStaveOptions;
            ResourceTexts.Fill(this, "Count", "Diameter", "Distance", "Direction", "Position", "DoubleStaves", "Apply", "Cancel");
        }

        private void Apply_Click(object sender, RoutedEventArgs e)
        {
            ((SingleStaveViewModel)DataContext).Apply();
            DialogResult = true;
        }
    }
}
