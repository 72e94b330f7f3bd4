/*
 * Loads the XAML of the overview input page; no further logic.
 */
using System.Windows.Controls;

namespace SOLRITO.Windows
{
    public partial class OverviewInputPage
    {
        public OverviewInputPage()
        {
            InitializeComponent();
        }
    }
}
