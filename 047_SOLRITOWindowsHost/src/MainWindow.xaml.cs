/*
 * Hosts the application's ribbon main window. The constructor applies the stored visual theme
 * before the XAML is built, registers a docking service with the shared application services, and
 * wires two hosting commands that show or hide the 2D and results pane contents. Theme changes go
 * through SetLayoutTheme, which swaps the Telerik resource dictionaries, mirrors the choice into a
 * themes service, and is persisted under the UserSettings Theme key. Culture-change notifications
 * and view-model Update events both end in DoUpdate. Loaded attaches listeners and may open two
 * info windows, Closing asks the docking service to save its state, and Unloaded detaches.
 */
using SOLRITO.Project; // just to work with ApplicationServices
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;


using Telerik.Windows.Controls;
using SOLRITO.Windows.Commands;
using System.IO;
using Telerik.Windows;
using Telerik.Windows.Controls.ChromeTabs;
using SOLRITO.Windows.Host.Commands;
using SOLRITO.Windows.Docking;

namespace SOLRITO.Windows.Host
{
    public partial class MainWindow : RadRibbonWindow
    {
        /// <summary>
        /// Created in the constructor with ClientArea as its dock target and registered with
        /// ApplicationServices; language changes and window closing are forwarded to it.
        /// </summary>
        private DockingService dockingService;

        /// <summary>
        /// Bound as the DataContext; attach and detach do nothing while it is null.
        /// </summary>
        private SOLRITO.Windows.Host.ViewModels.MainViewModel _viewModel;
        /// <summary>
        /// Kept in a field so that detach can remove the same delegate instance from
        /// cmdCultureChange.CanExecuteChanged.
        /// </summary>
        private EventHandler m_languageChangedEventListener;
        private DialogManager dialogManager;

        /// <summary>
        /// Runs once before any instance is created, turning off the Windows theme for
        /// RadRibbonWindow.
        /// </summary>
        static MainWindow()
        {
            RadRibbonWindow.IsWindowsThemeEnabled = false;
        }
        
        public MainWindow()
        {
            _viewModel = new SOLRITO.Windows.Host.ViewModels.MainViewModel();
            DataContext = _viewModel;
            // The default of IsInDesignMode is true only inside a designer, so the theme is
            // applied only at run time. It runs before InitializeComponent so the XAML is built
            // against the chosen dictionaries, and a missing setting falls back to Office_Black.
            if (!(bool)DependencyPropertyDescriptor.FromProperty(DesignerProperties.IsInDesignModeProperty, typeof(FrameworkElement)).Metadata.DefaultValue)
                SetLayoutTheme(SellaVia.Setting.GetValue<string>("UserSettings", "Theme", "Office_Black"));
         
            InitializeComponent();     
            dialogManager = new DialogManager();

            // Must follow InitializeComponent, because ClientArea, MainMenu, Pane2D and
            // PaneResults are created by it.
            this.dockingService = new DockingService() { Dock = ClientArea };
            SellaVia.Common.IApplicationServices asService = ApplicationServices.Instance;
            asService.AddService(this.dockingService);
            MainMenu.DockinService = this.dockingService;
            MainMenu.InitViewsDropDownList();
            // The parameter must be a boxed bool. True shows the pane content; false hides it only
            // while the pane itself is not hidden, and Hidden keeps the content's layout space.
            HostingCommands.Graphic2DVisibility.ExecuteDelegate = new Action<Object>((parameter) =>
            {
                if ((bool)parameter)
                {
                    ((Pane2D.Content as FrameworkElement)).Visibility = Visibility.Visible;
                }
                else
                {
                    if (!Pane2D.IsHidden)
                        ((Pane2D.Content as FrameworkElement)).Visibility = Visibility.Hidden;
                }
            });
            // Same pattern as the 2D pane, applied to the results pane.
            HostingCommands.ResultsVisibility.ExecuteDelegate = new Action<Object>((parameter) =>
            {
                if ((bool)parameter)
                {
                    ((PaneResults.Content as FrameworkElement)).Visibility = Visibility.Visible;
                }
                else
                {
                    if (!PaneResults.IsHidden)
                        ((PaneResults.Content as FrameworkElement)).Visibility = Visibility.Hidden;
                }
            });

            m_languageChangedEventListener = new EventHandler(OnLanguageChanged);
            // CanExecuteChanged of the culture command serves as the language-changed signal.
            CommandProvider.cmdCultureChange.CanExecuteChanged += m_languageChangedEventListener;
        }

        /// <summary>
        /// Builds the path LocalApplicationData\HDB\Layout.xml and creates the HDB folder if it is
        /// absent.
        /// </summary>
        private string LayoutFileName()
        {
            string str = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData).Trim();
            // Appends a backslash only when the base path lacks one, so the path never contains a
            // doubled separator.
            if (str[str.Length - 1].ToString() != "\\")
                str = str + "\\";
            str = str + "HDB\\";
            if (!Directory.Exists(str))
                Directory.CreateDirectory(str);
            return str + string.Format("Layout.xml");
        }

        /// <summary>
        /// Serializes the RadDocking layout into memory, reads it back as text and writes it to the
        /// LayoutFileName path, overwriting any earlier file; nothing is written when mainGrid
        /// holds no RadDocking.
        /// </summary>
        private void SaveLayout()
        {
            MemoryStream memoryStream = new MemoryStream();
            RadDocking radDocking = mainGrid.FindChildByType<RadDocking>();
            if (radDocking == null)
                return;
            radDocking.SaveLayout(memoryStream);
            // Rewinds after SaveLayout so the reader starts at the first byte rather than at the
            // end of the stream.
            memoryStream.Seek(0L, SeekOrigin.Begin);
            string end = new StreamReader(memoryStream).ReadToEnd();
            using (StreamWriter streamWriter = new StreamWriter(this.LayoutFileName()))
                streamWriter.Write(end);
        }

        /// <summary>
        /// Reads the file at fileName line by line, joins the lines without separators, re-encodes
        /// the text as UTF-8 and passes it to RadDocking.LoadLayout. A missing file or a missing
        /// RadDocking leaves the layout unchanged.
        /// </summary>
        private void LoadLayoutFromString(string fileName)
        {
            if (!File.Exists(fileName))
                return;
            string empty = string.Empty;

            using (StreamReader streamReader = new StreamReader(fileName))
            {
                string text;
                while ((text = streamReader.ReadLine()) != null)
                    empty += text;
            }
            RadDocking radDocking = mainGrid.FindChildByType<RadDocking>();
            if (radDocking == null)
                return;
            using (Stream stream = (Stream)new MemoryStream(System.Text.Encoding.UTF8.GetBytes(empty)))
            {
                stream.Seek(0L, SeekOrigin.Begin);
                radDocking.LoadLayout(stream);
            }
        }

        /// <summary>
        /// e.Parameter carries the theme name, which is applied, stored for the next start, and
        /// then pushed to the window, ribbon, docking control and status bar so that controls
        /// already built pick up the new theme.
        /// </summary>
        private void HostingCommandsTheme_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            this.SetLayoutTheme(e.Parameter.ToString());
            SellaVia.Setting.SetValue("UserSettings", "Theme", e.Parameter.ToString());
            StyleManager.SetTheme((DependencyObject)this, StyleManager.ApplicationTheme);
            RadRibbonView visualChild = mainGrid.FindChildByType<RadRibbonView>();
            if (visualChild != null)
                StyleManager.SetTheme((DependencyObject)visualChild, StyleManager.ApplicationTheme);
            RadDocking radDocking = mainGrid.FindChildByType<RadDocking>();
            if (radDocking != null)
                StyleManager.SetTheme((DependencyObject)radDocking, StyleManager.ApplicationTheme);
            StyleManager.SetTheme((DependencyObject)StatusBar, StyleManager.ApplicationTheme);
        }

        /// <summary>
        /// Removes the current Telerik theme dictionaries, picks a Telerik theme and a
        /// themes-service name from the string, then merges three XAML dictionaries from the
        /// assembly Telerik.Windows.Themes.&lt;theme&gt;. Example: Office_Blue selects
        /// Office_BlueTheme and service theme Aero, and loads from
        /// Telerik.Windows.Themes.Office_Blue.
        /// </summary>
        private void SetLayoutTheme(string theme)
        {
           Contracts.IThemesService themesService = ApplicationServices.getSingletonService<Contracts.IThemesService>();
            
            // ToList copies the matches first, so the collection is not modified while it is being
            // enumerated.
            System.Windows.Application.Current.Resources.MergedDictionaries.Where<ResourceDictionary>((Func<ResourceDictionary, bool>)(n =>
            {
                if (n.Source != (Uri)null)
                    return n.Source.OriginalString.Contains("Telerik.Windows.Themes");
                return false;
            })).ToList<ResourceDictionary>().ForEach((Action<ResourceDictionary>)(n => System.Windows.Application.Current.Resources.MergedDictionaries.Remove(n)));
            switch (theme)
            {
                // Office2013 and Office_Black share a branch, but the string is left as is, so the
                // dictionaries load from the assembly named after whichever string was passed.
                case "Office2013":
                case "Office_Black":
                    StyleManager.ApplicationTheme = (Theme)new Office_BlackTheme();
                    themesService.Theme = "Dalnono";
                    break;
                case "Office_Blue":
                    StyleManager.ApplicationTheme = (Theme)new Office_BlueTheme();
                    themesService.Theme = "Aero";
                    break;
                case "Office_Silver":
                    StyleManager.ApplicationTheme = (Theme)new Office_SilverTheme();
                    themesService.Theme = "Aero";
                    break;
                case "Expression_Dark":
                    StyleManager.ApplicationTheme = (Theme)new Expression_DarkTheme();
                    themesService.Theme = "Black";
                    break;
                case "Summer":
                    StyleManager.ApplicationTheme = (Theme)new SummerTheme();
                    themesService.Theme = "Aero";
                    break;
                case "Vista":
                    StyleManager.ApplicationTheme = (Theme)new VistaTheme();
                    themesService.Theme = "Aero";
                    break;
                case "Windows7":
                    StyleManager.ApplicationTheme = (Theme)new Windows7Theme();
                    themesService.Theme = "Aero";
                    break;
                case "Windows8":
                    StyleManager.ApplicationTheme = (Theme)new Windows8Theme();
                    themesService.Theme = "Aero";
                    break;
                case "Windows8Touch":
                    StyleManager.ApplicationTheme = (Theme)new Windows8TouchTheme();
                    themesService.Theme = "Aero";
                    break;
                case "Transparent":
                    StyleManager.ApplicationTheme = (Theme)new TransparentTheme();
                    themesService.Theme = "Aero";
                    break;
                // Metro reuses Windows8Theme for StyleManager, while the dictionary URIs still use
                // the Metro name.
                case "Metro":
                    StyleManager.ApplicationTheme = (Theme)new Windows8Theme();
                    themesService.Theme = "Aero";
                    break;
                default:
                    // Unknown names are replaced by Office2013 so the URIs below point at that
                    // assembly; the service theme Default marks this fallback for the check at the
                    // end.
                    theme = "Office2013";
                    StyleManager.ApplicationTheme = (Theme)new Office_BlackTheme();
                    themesService.Theme = "Default";
                    break;
            }
            System.Windows.Application.Current.Resources.MergedDictionaries.Add(new ResourceDictionary()
            {
                Source = new Uri("/Telerik.Windows.Themes." + theme + ";component/Themes/System.Windows.xaml", UriKind.RelativeOrAbsolute)
            });
            System.Windows.Application.Current.Resources.MergedDictionaries.Add(new ResourceDictionary()
            {
                Source = new Uri("/Telerik.Windows.Themes." + theme + ";component/Themes/Telerik.Windows.Controls.xaml", UriKind.RelativeOrAbsolute)
            });
            System.Windows.Application.Current.Resources.MergedDictionaries.Add(new ResourceDictionary()
            {
                Source = new Uri("/Telerik.Windows.Themes." + theme + ";component/Themes/Telerik.Windows.Controls.Input.xaml", UriKind.RelativeOrAbsolute)
            });
            // Only the fallback branch sets Default, so the service records the Telerik theme name
            // for every recognized theme and Default otherwise.
            if (themesService.Theme != "Default")
            {
                themesService.TelerikTheme = theme;
            }
            else
                themesService.TelerikTheme = "Default";
        }

 
         /// <summary>
         /// Rebinds the window first and then has the docking service refresh its own
         /// language-dependent content.
         /// </summary>
         private void OnLanguageChanged(object sender, EventArgs e)
        {
            DoUpdate();
            dockingService.UpdateLanguage();
        }

        /// <summary>
        /// Setting DataContext to null and back forces every binding under the window to
        /// re-evaluate, for example to pick up new localized strings, even though the view model
        /// instance stays the same.
        /// </summary>
        protected void DoUpdate()
        {
            object oldValue = DataContext;
            DataContext = null;
            DataContext = oldValue;
        }

        private void RadRibbonWindow_Closing(object sender, CancelEventArgs e)
        {
            // Skips saving when an earlier handler has already cancelled the close.
            if (e.Cancel)
                return;
            this.dockingService.SaveState();
        }

        private void mainWindow_Loaded(object sender, RoutedEventArgs e)
        {
            // Refreshes bindings, subscribes to culture and view-model events, and then opens
            // whichever info windows their settings allow.
            DoUpdate(); 
            attach();

            showHdbZInfo();
            showDURAInfo();
        }

        private void mainWindow_Unloaded(object sender, RoutedEventArgs e)
        {
            detach();
            // When a debugger is attached, the whole process exits with code 0 once the window
            // unloads.
            if (Debugger.IsAttached)
                Environment.Exit(0);
        }

        protected void attach()
        {
            if ((_viewModel == null))
            {
                return;
            }

            CommandProvider.cmdCultureChange.CanExecuteChanged += m_languageChangedEventListener;
            
            _viewModel.attach();
            // Every Update raised by the view model rebinds the window through DoUpdate.
            _viewModel.Update += OnViewModelUpdate;
        }

        protected void detach()
        {
            if ((_viewModel == null))
            {
                return;
            }

            CommandProvider.cmdCultureChange.CanExecuteChanged -= m_languageChangedEventListener;
 
            // Removes the view-model handler added in attach, so Update no longer reaches this
            // window.
            _viewModel.Update -= OnViewModelUpdate;
        }

        private void OnViewModelUpdate(object sender, EventArgs e)
        {
            DoUpdate();
        }

        /// <summary>
        /// Shown only when the current thread culture is de-AT or de-DE, compared
        /// case-insensitively, and ShowHdbZInfo is true or unset; for example, fr-FR never shows
        /// it.
        /// </summary>
        private void showHdbZInfo()
        {
            var culture = System.Threading.Thread.CurrentThread.CurrentCulture;
            if ((culture.Name.Equals("de-AT", StringComparison.InvariantCultureIgnoreCase) ||
                 culture.Name.Equals("de-DE", StringComparison.InvariantCultureIgnoreCase)) &&
                SellaVia.Setting.GetValue<bool>("UserSettings", "ShowHdbZInfo", true))
            {
                Window infoWindow = new SOLRITO.Windows.Dialogs.HdbZInfoWindow();
                // Owned by the application's main window so it stays above it; Show is modeless,
                // so Loaded continues without waiting.
                infoWindow.Owner = System.Windows.Application.Current.MainWindow;
                infoWindow.Show();
            }

        }

        private void showDURAInfo()
        {
            // Shown for every culture unless ShowDuraInfo is stored as false; this runs after the
            // HdbZ check, so both windows can be open together.
            if (SellaVia.Setting.GetValue<bool>("UserSettings", "ShowDuraInfo", true))
            {
                Window infoWindow = new SOLRITO.Windows.Dialogs.DuraInfoWindow();
                infoWindow.Owner = System.Windows.Application.Current.MainWindow;
                infoWindow.Show();
            }

        }
    }

}
