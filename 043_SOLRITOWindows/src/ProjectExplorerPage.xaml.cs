/*
 * Hosts a ProjectExplorer built over the root of the data element service and adds a separator and
 * five image buttons to its TopToolBar. The buttons run the merge preview, merge print, parts
 * list, order list and refresh-all-positions commands on the explorer's checked data elements. The
 * constructor creates and configures the explorer, shows it once in a throwaway minimized window,
 * then places it in MainGrid. On load and after each culture change, DoUpdate reassigns the
 * tooltips of the last five toolbar buttons so they follow the current language.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using ASFrame.WPF.Controls;
using SOLRITO.Contracts;
using SOLRITO.Project;
using SOLRITO.Windows.Commands;
using SOLRITO.Windows.Properties;
using SellaVia.Data.WPF;
using SellaVia.Design;
using SellaVia.Design.Images.Media;
using SellaVia.WPF.Controlls;

namespace SOLRITO.Windows
{
    public partial class ProjectExplorerPage : System.Windows.Controls.UserControl
    {
        /// <summary>
        /// Instance of the SellaVia.Data.WPF ProjectExplorer.
        /// </summary>
        private SellaVia.Data.WPF.ProjectExplorer projectExplorer;

        public ProjectExplorerPage()
        {
            InitializeComponent();

            //Instantiate a new instance of the ProjectExplorer
            projectExplorer = new SellaVia.Data.WPF.ProjectExplorer(ApplicationServices.getSingletonService<IDataElementService>().Root);
            // The buttons are appended after the explorer's own toolbar items, so they become the
            // last five Button items, which is the position DoUpdate depends on.
            AddButtonsToToolBar();
            projectExplorer.IsImportAllowed = true;
            projectExplorer.FilterForFileDialog = "HDB (*.hdb)|*.hdb|XML Files (*.xml)|*.xml;*.hdb;*.xml";
            projectExplorer.LanguageChangeCommand = (ILanguageChangeCommand)CommandProvider.cmdCultureChange;
            // DoUpdate runs on every execution of the shared culture change command, so the
            // tooltips added here are refreshed in the new language.
            projectExplorer.LanguageChangeCommand.Executed += LanguageChangeCommand_Executed;

            //Fix! Initialize the Themes in ProjectExplorerControl.
            Window temp = new Window();
            // Showing the explorer as window content once lets it apply its templates and themes
            // before it is placed in the page.
            temp.WindowState = WindowState.Minimized;
            temp.ShowInTaskbar = false;
            temp.Content = projectExplorer;
            temp.Show();
            // Clearing Content detaches the explorer from the temporary window; without this,
            // adding it to MainGrid below would throw, because a WPF element can have only one
            // logical parent.
            temp.Content = null;
            temp.Close();

            MainGrid.Children.Add(projectExplorer);
        }

        #region Public Methods

        /// <summary>
        /// Sets the SelectedNode to the Project.
        /// </summary>
        public void SetSelectedNode_Project()
        {
            // Forwards to the hosted explorer, which does the selection itself.
            projectExplorer.SetSelectedNode_Project();
        }

        /// <summary>
        /// Sets the SelectedNode to the Position.
        /// </summary>
        public void SetSelectedNode_Position()
        {
            projectExplorer.SetSelectedNode_Position();
        }

        #endregion Public Methods

        #region Event Handlers

        private void Page_Loaded(object sender, RoutedEventArgs e)
        {
            // TryFindResource returns null when MenuBrush is missing, which leaves the background
            // unset instead of throwing.
            projectExplorer.Background = (Brush)TryFindResource("MenuBrush");
            DoUpdate();
        }

        private void LanguageChangeCommand_Executed(object sender, System.Globalization.CultureInfo newCulture, System.Globalization.CultureInfo oldCulture)
        {
            // do update UI and translations
            DoUpdate();
        }

        private void DoUpdate()
        {
            // Only Button items are collected, so separators are skipped and the indexes count
            // back from the end. For example, if the explorer already holds three buttons, Count
            // is 8 and indexes 3 to 7 map to preview, print, parts list, order list and refresh.
            // At least five buttons must exist, in the same order AddButtonsToToolBar adds them.
            List<Button> tbItems = ((projectExplorer.FindName("TopToolBar") as ToolBar).Items).OfType<Button>().ToList();

            tbItems[tbItems.Count - 5].ToolTip = SellaVia.Design.Text.MergePreview;
            tbItems[tbItems.Count - 4].ToolTip = SellaVia.Design.Text.MergePrint;
            tbItems[tbItems.Count - 3].ToolTip = SellaVia.Design.Text.PartsList;
            tbItems[tbItems.Count - 2].ToolTip = SellaVia.Design.Text.OrderList;
            tbItems[tbItems.Count - 1].ToolTip = SOLRITO.Windows.Properties.Resources.UpdateAllPositions;
        }
        #endregion Event Handlers

        #region Private Methods

        /// <summary>
        /// Creates the buttons and adds them to the TopToolBar of the ProjectExplorerControl.
        /// </summary>
        private void AddButtonsToToolBar()
        {
            // Builds a button whose content is a 16x16 image loaded from the given relative or
            // absolute URI.
            Func<string, Button> bCreator = (string url) =>
            {
                Button tb = new Button();
                Image image = new Image();
                image.Stretch = Stretch.Fill;
                image.Width = 16d;
                image.Height = 16d;
                BitmapImage bitmap = new BitmapImage();
                // BeginInit and EndInit wrap the UriSource assignment so the bitmap loads only
                // once its source is set.
                bitmap.BeginInit();
                bitmap.UriSource = new Uri(url, UriKind.RelativeOrAbsolute);
                bitmap.EndInit();
                image.Source = bitmap;
                tb.Content = image;
                return tb;
            };

            ToolBar projectExplorerControlToolBar = projectExplorer.FindName("TopToolBar") as ToolBar;

            // Merge Preview
            projectExplorerControlToolBar.Items.Add(new Separator());
            Button btnMergePreview = bCreator(Images_16x16.Preview);
            btnMergePreview.ToolTip = Text.MergePreview;
            // The lambda reads CheckedDataElements at click time, so the command gets the current
            // checked set, and the command parameter p is ignored.
            btnMergePreview.Command = new DelegateCommand(p =>
            {
                CommandProvider.cmdMergePreview.Execute(projectExplorer.CheckedDataElements);
            });
            projectExplorerControlToolBar.Items.Add(btnMergePreview);

            // Merge Print
            Button btnMergePrint = bCreator(Images_16x16.Print);
            btnMergePrint.Command = new DelegateCommand(p =>
            {
                CommandProvider.cmdMergePrint.Execute(projectExplorer.CheckedDataElements);
            });
            btnMergePrint.ToolTip = Text.MergePrint;
            projectExplorerControlToolBar.Items.Add(btnMergePrint);

            // Parts List
            Button btnPartsList = bCreator(Images_16x16.Page);
            btnPartsList.Command = new DelegateCommand(p =>
            {
                Commands.SOLRITOCommands.PartsList.Execute(projectExplorer.CheckedDataElements, null);
            });
            btnPartsList.ToolTip = Text.PartsList;
            projectExplorerControlToolBar.Items.Add(btnPartsList);

            // Order List
            Button btnOrderList = bCreator(Images_16x16.Partslist);
            btnOrderList.Command = new DelegateCommand(p =>
            {
                Commands.SOLRITOCommands.OrderList.Execute(projectExplorer.CheckedDataElements, null);
            });
            btnOrderList.ToolTip = Text.OrderList;
            projectExplorerControlToolBar.Items.Add(btnOrderList);

            // Refresh Positions
            Button btnRefreshPositions = bCreator(Images_16x16.Refresh);
            btnRefreshPositions.Command = new DelegateCommand(p =>
            {
                Commands.SOLRITOCommands.RefreshAllPositions.Execute(projectExplorer.CheckedDataElements, null);
            });
            // This tooltip comes from the application's own resources rather than the shared
            // design texts, matching the last entry in DoUpdate.
            btnRefreshPositions.ToolTip = SOLRITO.Windows.Properties.Resources.UpdateAllPositions;
            projectExplorerControlToolBar.Items.Add(btnRefreshPositions);
        }
        #endregion Private Methods
    }
}
