/*
 * Code-behind for a ribbon menu control that builds its drop-down menus in code: layouts, docking
 * views, languages and plug-in tools. It binds to a MenuViewModel and sends layout and view
 * actions to the DockingService set through DockinService. DoUpdate rebuilds the view, layout and
 * plug-in menus and re-applies the DataContext. DoUpdate runs on Loaded, on view-model Update
 * events and whenever the culture-change command raises CanExecuteChanged. Subscriptions are added
 * on Loaded and removed on Unloaded. Opening the backstage hides the 2D and results panes, and
 * closing it shows again those that were visible before.
 */
using ASFrame.Extensions;
using ASFrame.IO;
using SOLRITO.Contracts;
using EnumDictionary = SOLRITO.Contracts.EnumDictionary;
using SOLRITO.Project;
using SOLRITO.Windows.Host.Commands;
using SOLRITO.Windows.Host.Properties;
using SOLRITO.Windows.Host.ViewModels;
using SOLRITO.ViewModel;
using SellaVia.Design.Images.Media;
using SellaVia.SoftReg;
using SellaVia.SoftReg.Auto;
using SOLRITO.Windows.Docking;
using SOLRITO.Windows.Docking.Controls;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media.Imaging;
using Telerik.Windows;
using Telerik.Windows.Controls;
using static SellaVia.Design.Images.Media.Images_16x16;
using SOLRITO.Windows.Commands;
using System;
using System.Linq;
using System.Collections.Generic;
using System.Resources;
using HDBProjExpl = global::SOLRITO.Windows.ProjectExplorerPage;
using System.Windows.Input;
using System.Windows.Interop;
using System.Runtime.InteropServices;

namespace SOLRITO.Windows.Host.Controls
{
    /// <summary>
    /// Interaktionslogik für MenuPage.xaml
    /// </summary>
    public partial class MenuPage : UserControl
    {
        #region Properties
        // Initialisierungsvariablen
        private bool isStart = true;
        /// <summary>
        /// These two flags remember whether the VIEW2D and VIEWRESULTS panes were visible when the
        /// backstage opened, so only those panes are shown again when it closes.
        /// </summary>
        private bool is2DPaneActive = true;
        private bool isPrintingPaneActive = true;

        private MenuViewModel _viewModel;
        private ViewController viewController;
        /// <summary>
        /// The handler is kept in a field so that the same delegate instance can later be removed
        /// with -= in detach.
        /// </summary>
        private EventHandler m_languageChangedEventListener;

        public MenuPage()
        {
            _viewModel = new MenuViewModel();
            // The DataContext is set before InitializeComponent so that XAML bindings resolve
            // against this view model as soon as they are created.
            DataContext = _viewModel;

            this.InitializeComponent();

            this.viewController = ApplicationServices.GetInstance().GetService<ViewController>();
            // The layout menu can be built before DockinService is assigned, because its delegates
            // read the property only when an item is clicked.
            InitLayoutDropDownList();
            CreateLanguageMenu();
            InitButtonEvents();
            CreatePlugInMenuItems();

            m_languageChangedEventListener = OnLanguageChanged;
            CommandProvider.cmdCultureChange.CanExecuteChanged += m_languageChangedEventListener;
        }

        public Windows.Docking.DockingService DockinService { get; set; }
        #endregion

        private void radButtonElementRegistration_Click(object sender, RoutedEventArgs e)
        {
            RegistrationWindow softwareRegistrationWindow = new RegistrationWindow(SRFactory.SoftReg(), false, false, true, false, "");
            softwareRegistrationWindow.ShowDialog();
        }

        private void InitLayoutDropDownList()
        {
            // Local factory for a menu item: the image string becomes a relative URI for the icon,
            // and a click handler is attached only when an action is given.
            Func<string, Action, string, bool, RadMenuItem> NewRadMenuItem = (text, action, image, enabled) =>
                {
                    RadMenuItem rMenuItem = new RadMenuItem();
                    rMenuItem.Header = text;
                    rMenuItem.IsEnabled = enabled;
                    Image image1 = new Image
                    {
                        Source = new System.Windows.Media.Imaging.BitmapImage(
                            new Uri(image, UriKind.Relative)
                            )
                    };
                    rMenuItem.Icon = image1;

                    if (action != null)
                    {
                        rMenuItem.Click += (object sender, RadRoutedEventArgs e) =>
                        {
                            action();
                        };
                    }

                    return rMenuItem;
                };


            // The old drop-down is cleared first, because DoUpdate calls this method again to
            // rebuild the menu with the current descriptions.
            this.radSplitButtonElementDefaultLayout.DropDownContent = null;

            RadContextMenu contextMenu = new RadContextMenu();
            contextMenu.Items.Add(NewRadMenuItem(_viewModel.DefaultLayout_Description, delegate { DockinService.ResetLayout(); }, DefaultLayout, true));
            // The old-layout entry is disabled when the program starts in AbLStudent mode.
            contextMenu.Items.Add(NewRadMenuItem(_viewModel.OldLayout_Description, delegate { DockinService.OldLayout(); }, OldLayout, !HdbData.StartProgramMode.Equals(EnumDictionary.ProgramMode.AbLStudent)));
            contextMenu.Items.Add(NewRadMenuItem(_viewModel.LoadLayout_Description, delegate { DockinService.LoadUserLayout(); }, Open, true));
            contextMenu.Items.Add(NewRadMenuItem(_viewModel.SaveLayout_Description, delegate { DockinService.SaveUserLayout(); }, Save, true));
          
            // A click on the main part of the split button resets the layout, like the first menu
            // entry.
            this.radSplitButtonElementDefaultLayout.Click += (object sender, RoutedEventArgs e) => DockinService.ResetLayout();
            this.radSplitButtonElementDefaultLayout.DropDownContent = contextMenu;
        }

        /// <summary>
        /// Unlike the layout menu, this reads DockinService.ViewMenuItems at once, so DockinService
        /// must be set before the call. Each item's enabled state is a snapshot of CanExecute(null)
        /// taken at build time and changes only when the menu is rebuilt.
        /// </summary>
        public void InitViewsDropDownList()
        {
            #region STATICs
            Func<IMenuItem, RadMenuItem> NewRadMenuItem = (menuItem) =>
            {
                RadMenuItem rMenuItem = new RadMenuItem() { Header = menuItem.Header };
                rMenuItem.Click += (object s, RadRoutedEventArgs e) => menuItem.ClickCommand.Execute(null);
                rMenuItem.IsEnabled = menuItem.ClickCommand.CanExecute(null);
                return rMenuItem;
            };
            #endregion

            this.radDropDownButtonElementView.DropDownContent = null;

            RadContextMenu contextMenu = new RadContextMenu();
            DockinService.ViewMenuItems.ToList().ForEach(n => contextMenu.Items.Add(NewRadMenuItem(n)));
            this.radDropDownButtonElementView.DropDownContent = contextMenu;
        }

        private void CreateLanguageMenu()
        {
            if (isStart)
            {
                RadContextMenu contextMenu = new RadContextMenu();

                // Each entry is inserted at index 0, so the menu lists countries in reverse order.
                // For example, a CountryList of A, B, C shows as C, B, A.
                foreach (Country n in ((MenuViewModel)DataContext).CountryList)
                {
                    RadMenuItem rMenuItem = new RadMenuItem();
                    rMenuItem.Header = n.Text;
                    rMenuItem.CommandParameter = n.CultureInfo;
                    // Clicking runs LanguageChangeCommand with the entry's CultureInfo as its
                    // parameter.
                    rMenuItem.Command = ((MenuViewModel)DataContext).LanguageChangeCommand;
                    Image image = new Image();
                    image.Source = n.ImageSource;
                    rMenuItem.Icon = image;
                    contextMenu.Items.Insert(0, rMenuItem);
                }
                this.LanguageRadRibbonSplitButton.DropDownContent = contextMenu;
            }
        }

        private void CreatePlugInMenuItems()
        {
            this.ToolsRadRibbonSplitButton.DropDownContent = null;

            IPlugInService pluginService = ApplicationServices.GetInstance().GetService(typeof(IPlugInService)) as IPlugInService;
            // Plug-in items are built only while isStart is set. With no plug-ins, the Tools
            // button is collapsed instead.
            if (pluginService != null && pluginService.List != null && pluginService.List.Count > 0 && isStart) // Loop only once, at application start
            {
                RadContextMenu contextMenu = new RadContextMenu();
                // The loop runs backwards and inserts at index 0, so the final order matches the
                // list. With 3 plug-ins, index 2 is added, then 1 goes in front of it and then 0,
                // giving 0, 1, 2.
                for (int i = pluginService.List.Count - 1; i >= 0; i--)
                {
                    RadMenuItem rMenuItem = new RadMenuItem();

                    // The header is the resource string keyed by the plug-in name, or the raw name
                    // when no such resource exists.
                    string value = SOLRITO.Windows.Properties.Resources.ResourceManager.GetString(pluginService.List[i].Name);
                    if (value != null)
                    {
                        rMenuItem.Header = value;
                    }
                    else
                    {
                        rMenuItem.Header = pluginService.List[i].Name;
                    }
                    rMenuItem.Click += plugInMenuItem_Click;
                    // The list index is stored as text in Tag; plugInMenuItem_Click parses it back
                    // to find the plug-in.
                    rMenuItem.Tag = i.ToString();
                    rMenuItem.Icon = getImage((System.Drawing.Bitmap)pluginService.List[i].Image);
                    contextMenu.Items.Insert(0, rMenuItem);
                }
                this.ToolsRadRibbonSplitButton.DropDownContent = contextMenu;
            }
            else if (isStart)
            {
                this.ToolsRadRibbonSplitButton.Visibility = Visibility.Collapsed;
            }
        }

        private void plugInMenuItem_Click(object sender, Telerik.Windows.RadRoutedEventArgs e)
        {
            // Activation is queued on the UI dispatcher, so it runs after the current click
            // handling has returned.
            Application.Current.Dispatcher.BeginInvoke(new Action(() =>
                {
                    if (int.TryParse((sender as RadMenuItem).Tag.ToString(), out int index))
                    {
                        IPlugInService pluginService = ApplicationServices.GetInstance().GetService(typeof(IPlugInService)) as IPlugInService;
                        pluginService?.List[index].PlugIn.Activate(ApplicationServices.GetInstance());
                    }
                }));
        }

        private static Image getImage(System.Drawing.Bitmap source)
        {
            return new Image { Source = loadBitmap(source) };
        }

        [DllImport("gdi32.dll")]
        private static extern bool DeleteObject(IntPtr hObject);

        private static BitmapSource loadBitmap(System.Drawing.Bitmap source)
            {
                // GetHbitmap creates a GDI bitmap handle that WPF does not own. The finally block
                // releases it with DeleteObject once the BitmapSource has been created, even if
                // creation throws.
                IntPtr hBitmap = source.GetHbitmap();
                try
                {
                    return System.Windows.Interop.Imaging.CreateBitmapSourceFromHBitmap(
                        hBitmap, IntPtr.Zero, Int32Rect.Empty,
                        BitmapSizeOptions.FromEmptyOptions());
                }
                finally
                {
                    DeleteObject(hBitmap);
                }
            }

        private void InitButtonEvents()
        {
            // Ordneransicht des Explorers aktivieren
            this.radSplitButtonProject.Click += delegate {
                // The project and position buttons act as a pair: checking one unchecks the other
                // before the explorer switches view.
                this.radButtonElementPosition.IsChecked = false;
                this.radSplitButtonProject.IsChecked = true;
                (DockinService.LayoutController.ProjectExplorer as HDBProjExpl).SetSelectedNode_Project();
            };
            // Einstellen Projektexplorer auf Logische Sicht
            this.radButtonElementPosition.IsChecked = true; // Standard = LOGISCHE SICHT
            // The position (logical) view is checked by default, and this handler keeps it checked
            // and switches the project explorer to it.
            this.radButtonElementPosition.Click += delegate {
                this.radSplitButtonProject.IsChecked = false;
                this.radButtonElementPosition.IsChecked = false;
                this.radButtonElementPosition.IsChecked = true;
                (DockinService.LayoutController.ProjectExplorer as HDBProjExpl).SetSelectedNode_Position();
            };
        }

        private void RadRibbonButton_Click(object sender, RoutedEventArgs e)
        {
            // Moving focus to the next element and back makes the focused element lose focus once,
            // so lost-focus processing, such as bindings that update on focus loss, runs before
            // the ribbon command.
            UIElement element = Keyboard.FocusedElement as UIElement;
            if (element != null)
            {
                element.MoveFocus(new TraversalRequest(FocusNavigationDirection.Next));
                element.MoveFocus(new TraversalRequest(FocusNavigationDirection.Previous));
            }
        }

        private void RadRibbonBackstage_IsVisibleChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            if ((bool)e.NewValue)
            {
                // Merken
                var view2DPane = DockinService.Dock.Panes.Where(p => RadDocking.GetSerializationTag(p).Equals("VIEW2D")).FirstOrDefault();
                // Panes are found by their docking serialization tag, and their visibility is
                // recorded before both are hidden.
                is2DPaneActive = !view2DPane.IsHidden;
                var resultsPane = DockinService.Dock.Panes.Where(p => RadDocking.GetSerializationTag(p).Equals("VIEWRESULTS")).FirstOrDefault();
                isPrintingPaneActive = !resultsPane.IsHidden;
                // Ausblenden
                HostingCommands.Graphic2DVisibility.Execute(false);
                HostingCommands.ResultsVisibility.Execute(false);
            }
            else
            {
                // Evtl. nach dem Schließen der Backstage wieder einblenden
                if (is2DPaneActive)
                    HostingCommands.Graphic2DVisibility.Execute(true);
                // Only panes that were visible when the backstage opened are shown again, so a
                // pane the user had hidden stays hidden.
                if (isPrintingPaneActive)
                    HostingCommands.ResultsVisibility.Execute(true);
            }
        }

        private void RadContextMenu_Opening(object sender, RadRoutedEventArgs e)
        {
            // Aktuelles Thema Checked
            var menu = sender as RadContextMenu;
            // Each item is checked only if its command parameter text equals the current Telerik
            // theme name, so exactly the active theme shows a check mark.
            var ts = ApplicationServices.getSingletonService<IThemesService>();
            menu.ChildrenOfType<RadMenuItem>().ToList().ForEach(n =>
                            n.IsChecked = n.CommandParameter.ToString().Equals(ts.TelerikTheme));
        }

        private void OnLanguageChanged(object sender, EventArgs e)
        {
            DoUpdate();
        }

        protected void DoUpdate()
        {
            // Setting the DataContext to null and back forces all bindings to read the view model
            // again, for example localized texts after a language change.
            object data = DataContext;
            DataContext = null;
            DataContext = data;
            // The view menu is rebuilt here rather than in the constructor because it needs
            // DockinService, which is assigned after construction.
            InitViewsDropDownList();
            InitLayoutDropDownList();
            CreatePlugInMenuItems();
        }

        private void menuPage_Loaded(object sender, RoutedEventArgs e)
        {
            DoUpdate();
            attach();
        }

        private void menuPage_Unloaded(object sender, RoutedEventArgs e)
        {
            detach();
        }

        protected void attach()
        {
            if (_viewModel != null)
            {
                // The same stored delegate is added here and removed in detach, so load and unload
                // pair up for this subscription.
                CommandProvider.cmdCultureChange.CanExecuteChanged += m_languageChangedEventListener;
                _viewModel.attach();
                // View-model Update events trigger a full DoUpdate while the control is loaded.
                _viewModel.Update += OnViewModelUpdate;
            }
        }

        protected void detach()
        {
            if (_viewModel != null)
            {
                CommandProvider.cmdCultureChange.CanExecuteChanged -= m_languageChangedEventListener;
                _viewModel.Update -= OnViewModelUpdate;
            }
        }

        private void OnViewModelUpdate(object sender, EventArgs e)
        {
            DoUpdate();
        }
    }
}
