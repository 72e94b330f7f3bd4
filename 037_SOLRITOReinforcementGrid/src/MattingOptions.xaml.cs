using System.Windows;

namespace SOLRITO.ReinforcementGrid
{
    /// <summary>
    /// The dialog of a standard mesh: its type from the catalogue, its offset and its direction.
    /// </summary>
    public partial class MattingOptions : Window
    {
        public MattingOptions()
        {
            InitializeComponent();
            Title = Ressource.ReinforcementGrid.MattingOptions;
            ResourceTexts.Fill(this, "MattingName", "OffsetDX", "OffsetDY", "Direction", "Apply", "Cancel");
        }

        private void Apply_Click(object sender, RoutedEventArgs e)
        {
            ((ReinforcementMeshViewModel)DataContext).Apply();
            DialogResult = true;
        }
    }
}
