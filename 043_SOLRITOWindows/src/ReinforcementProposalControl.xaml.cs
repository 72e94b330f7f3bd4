/*
 * Code-behind for a user control that only loads its markup and has no logic of its own.
 */
using System.Windows;
using System.Windows.Controls;

namespace SOLRITO.Windows
{
    /// <summary>
    /// Interaction logic for ReinforcementProposalControl.xaml
    /// </summary>
    public partial class ReinforcementProposalControl : UserControl
    {
        public ReinforcementProposalControl()
        {
            InitializeComponent();

        }
    }
}
