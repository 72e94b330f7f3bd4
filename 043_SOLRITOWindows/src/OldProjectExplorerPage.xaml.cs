/*
 * Embeds the Windows Forms project explorer in a WPF page: on page load a borderless,
 * non-top-level form docked to fill its host is made to display the shared data root, then placed
 * in a WindowsFormsHost added to the page grid.
 */
using ASFrame.WPF.Controls;
using SellaVia.Data;
using SOLRITO.Project;
using SOLRITO.Contracts;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Forms.Integration;
using System.Windows.Forms;

namespace SOLRITO.Windows
{
    /// <summary>
    /// Interaction logic for OldProjectExplorerPage.xaml
    /// </summary>
    public partial class OldProjectExplorerPage : Page
    {
        public OldProjectExplorerPage()
        {
            InitializeComponent();
        }

        void Page_Loaded(object sender, RoutedEventArgs e)
        {
            var host = new WindowsFormsHost();
            var explorer = new frmProjectExplorer();
            explorer = new frmProjectExplorer();
            explorer.FormBorderStyle = FormBorderStyle.None;
            // A form must not be top level to become the child of a host control.
            explorer.TopLevel = false;
            explorer.Dock = DockStyle.Fill;

            explorer.Display(ApplicationServices.getSingletonService<IDataElementService>().Root);
            host.Child = explorer;
            myWPFGrid.Children.Add(host);
        }
    }
}
