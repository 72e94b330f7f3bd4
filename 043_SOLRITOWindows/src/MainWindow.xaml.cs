/*
 * Main application window: it hosts the menu, status and client pages, restores and stores its
 * placement in the Setting store, and routes file, print, delete and help commands to services
 * from ApplicationServices. Startup runs deferred on the dispatcher from Window_Loaded. That
 * startup wires calculation and arrangement events, which set the PrintCanExecute and isCleared
 * flags read by the print and delete commands. File work goes through an ILoadSaveService created
 * with this window as its ILoadSaveDocument, whose LoadFile and SaveFile move data in and out of
 * the shared StructureData root. A close asks about unsaved work, deactivates plug-ins, saves
 * settings and destroys the services.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Input;
using System.Windows.Forms.Integration;
using SOLRITO.Project;
using SOLRITO.Contracts;
using EnumDictionary = SOLRITO.Contracts.EnumDictionary;
using System.IO;
using System.Reflection;
using SellaVia.Data;
using SellaVia;
using SellaVia.Common;
using System.ComponentModel;
using System.Windows.Threading;
using AvalonDock;
using System.Windows.Controls.Primitives;
using System.Windows.Interactivity;
using ASFrame.WPF.Controls;
using SellaVia.WPF.Controlls;
using ASFrame.Extensions;
using ASFrame.IO;

namespace SOLRITO.Windows
{
    /// <summary>
    /// Interaction logic for MainWindow.xaml
    /// </summary>
    public partial class MainWindow : Window, ILoadSaveDocument
    {
        /// <summary>
        /// Root data object from the IDataElementService singleton, fetched once in the
        /// constructor; its Changed flag is the dirty state that DataChanged reports and that load,
        /// save and startup reset.
        /// </summary>
        StructureData AppData;
		/// <summary>
		/// Created only in the deferred Window_Loaded block, so it is null before that block runs;
		/// SetWindowText checks for this.
		/// </summary>
		ILoadSaveService AppLoadSave;
        /// <summary>
        /// Null when no IPrintingService is registered, which disables print and preview through
        /// PrintCmd_CanExecute.
        /// </summary>
        IPrintingService Printing;
        DialogManager dialogManager;
        
        /// <summary>
        /// True after a finished calculation and false after a clear or any arrangement property
        /// change; while false, print, preview and export start a calculation before producing
        /// output.
        /// </summary>
        bool PrintCanExecute;
        /// <summary>
        /// Starts true, so the delete command stays disabled until the first Calculated event
        /// arrives.
        /// </summary>
        bool isCleared = true;
        ICalculationService calculation;
        /// <summary>
        /// True only while the deferred startup block runs; Window_Closing cancels every close
        /// request during that time.
        /// </summary>
        bool isWindow_Loaded;
        
        /// <summary>
        /// Disables the view controller before the XAML is built, so views stay inactive until
        /// Window_Loaded enables it again.
        /// </summary>
        public MainWindow()
        {
            IViewController cntrl = ApplicationServices.GetInstance().GetService(typeof(IViewController)) as IViewController;
            if (cntrl != null)
		    {
			    cntrl.Enabled = false;
		    }
            this.InitializeComponent();

            AppData = SOLRITO.Project.ApplicationServices.getSingletonService<SOLRITO.Contracts.IDataElementService>().Root;
            // Adds to the global ApplicationCommands.SaveAs gestures, so F12 triggers Save As
            // wherever the command is bound.
            ApplicationCommands.SaveAs.InputGestures.Add(new KeyGesture(Key.F12));
            dialogManager = new DialogManager();
        }
        
        /// <summary>
        /// Title is a fixed prefix plus the entry assembly's description, then the file's short
        /// name when the current file exists on disk; for a file named a.hdb the title ends in ",
        /// a.hdb".
        /// </summary>
        void SetWindowText()
        {
            string prodId = (Assembly.GetEntryAssembly().GetCustomAttributes(typeof(AssemblyDescriptionAttribute),false)[0] as AssemblyDescriptionAttribute).Description;
            this.Title = "HDB " + prodId;

            // An empty FileName, as after New or a restoration load, leaves only the prefix and
            // description.
            if (AppLoadSave != null && AppLoadSave.FileName.Length > 0)
            {
                FileInfo fi = new FileInfo(AppLoadSave.FileName);
                if (fi.Exists)
                {
                    this.Title += ", " + fi.Name;
                }
            }
        }
        private void Window_Loaded(object sender, RoutedEventArgs e)
        {
            // Queued on the dispatcher so the work runs after loading completes; the flag is set
            // first so a close request cannot interrupt the startup.
            Dispatcher.BeginInvoke((Action)(() =>
            {
                isWindow_Loaded = true;
                FastUpdateLayout();
                // Any stored state other than Maximized comes back as Normal, so a window closed
                // minimized does not reopen minimized; with nothing stored it starts maximized.
                WindowState = SellaVia.Setting.GetValue("MainForm", "WindowState", WindowState.Maximized) == WindowState.Maximized ? WindowState.Maximized : WindowState.Normal;
                Left = SellaVia.Setting.GetValue("MainForm", "Left", Left);
                Top = SellaVia.Setting.GetValue("MainForm", "Top", Top);
                // Height and width fall back to 768 by 1024 when nothing is stored, while Left and
                // Top fall back to the current position.
                Height = SellaVia.Setting.GetValue("MainForm", "Height", 768.0);
                Width = SellaVia.Setting.GetValue("MainForm", "Width", 1024.0);

                // The service is handed this window, which serves as its ILoadSaveDocument through
                // LoadFile, SaveFile and DataChanged.
                AppLoadSave = Factory.GetLoadSaveService(this);
                AppLoadSave.Filter = "HDB (*.hdb)|*.hdb|XML Files (*.xml)|*.xml";
                Printing = ApplicationServices.GetInstance().GetService(typeof(IPrintingService)) as IPrintingService;
                calculation = ApplicationServices.GetInstance().GetService(typeof(ICalculationService)) as ICalculationService;
                if (calculation != null)
                {
                    // Without these handlers PrintCanExecute would stay false, so every print
                    // would recalculate, and isCleared would stay true, keeping delete disabled.
                    calculation.Calculated += cal_Calculated;
                    calculation.Cleared += calcultaion_Cleared;
                }
                IArrangementService arrangement = ApplicationServices.GetInstance().GetService(typeof(IArrangementService)) as IArrangementService;
                if (arrangement != null)
                {
                    arrangement.PropertyChanged += arrangementService_PropertyChanged;
                }

                // The pages are created only after the services above are fetched and wired.
                MenuFrame.Content = new MenuPage();
                StatusFrame.Content = new StatusPage();
                ClientFrame.Content = new ClientPage();

                IViewController view = ApplicationServices.GetInstance().GetService(typeof(IViewController)) as IViewController;
                IOptionsService optionsService = ApplicationServices.GetInstance().GetService<IOptionsService>();
                // The position of the last session, kept on close under the last-settings start.
                string lastPosition = SellaVia.Setting.GetValue<string>("Options", "LastPosition", string.Empty);
                // The stored position is applied only when the start type is not STANDARD and text
                // was stored; Window_Closing writes it under the LASTSETTINGS start. Its design
                // code is then passed to the design-code service so both hold the same code.
                if (optionsService.ProgramStartType.Value != EnumDictionary.ProgramStartType.STANDARD && lastPosition.Length > 0)
                {
                    System.Xml.XmlDocument xml = new System.Xml.XmlDocument();
                    xml.LoadXml(lastPosition);
                    (view.Model as HDBPosition).SetXMLValues(xml.DocumentElement);
                    ApplicationServices.GetInstance().GetService<SOLRITO.Contracts.IDesignCodeService>().SetCodeAsString((view.Model as HDBPosition).Common.DesignCode);
                }
                // With the NEW option, an element built on the current view model is added to the
                // data at startup.
                if (optionsService.CreatePositions.Value == ECreatePositionsWith.NEW)
                {
                    ApplicationServices.GetInstance().GetService<IDataElementService>().Add(view.Model as StructureElement, true, true);
                }
                // Re-enables the controller disabled in the constructor; the dirty flag is cleared
                // afterwards so startup additions do not count as unsaved changes.
                view.Enabled = true;
                view.Refresh();
                AppData.Changed = false;

                // The partner tool RIB hands over its input; otherwise a restoration file comes
                // first, then a file named on the command line.
                if (HdbData.StartProgramMode == EnumDictionary.ProgramMode.RIB)
                {
                    ((ImbAECService)ApplicationServices.getSingletonService<IRibService>()).Load();
                }
                else
                {
                    // A restoration file found among AppData.RestorationFiles wins over a
                    // command-line file; only args[1] is checked, and only when it exists on disk.
                    System.IO.FileInfo rst = new SellaVia.Data.WPF.Restoration.Restoration().GetRestorationFileInfo(AppData.RestorationFiles);
                    string[] args = Environment.GetCommandLineArgs();
                    if (rst != null)
                    {
                        // A restoration file goes to the private LoadFile, which clears FileName
                        // so the restored data is not tied to any file.
                        LoadFile(rst.FullName);
                    }
                    else if (args.Length > 1 && File.Exists(args[1]))
                    {
                        AppLoadSave.Load(args[1]);
                    }
                }
                SetWindowText();
                // Clearing the flag lets closing proceed again once startup, including any file
                // load, has finished.
                isWindow_Loaded = false;
            }));
        }

        /// <summary>
        /// The window's place and size under MainForm in the settings; Window_Loaded reads them.
        /// The bounds are kept only from the normal state.
        /// </summary>
        private void SaveSettings()
        {
            // Bounds of a maximized or minimized window are not stored, so the last normal bounds
            // stay in the settings.
            if (WindowState == WindowState.Normal)
            {
                // Values are stored rounded to whole numbers; for example a Left of 120.6 is
                // stored as "121".
                SellaVia.Setting.SetValue("MainForm", "Left", Left.ToString("0"));
                SellaVia.Setting.SetValue("MainForm", "Top", Top.ToString("0"));
                SellaVia.Setting.SetValue("MainForm", "Height", Height.ToString("0"));
                SellaVia.Setting.SetValue("MainForm", "Width", Width.ToString("0"));
            }
            // The state is stored by name; Window_Loaded compares it only with Maximized.
            SellaVia.Setting.SetValue("MainForm", "WindowState", WindowState.ToString());
        }

        /// <summary>
        /// Shows and at once closes a 10 by 10 topmost window placed 2000 units above the screen
        /// with no taskbar entry, so the user does not see it; it runs first in the deferred
        /// startup.
        /// </summary>
        private void FastUpdateLayout()
        {
            
            Window w = new Window();
            w.Width = 10;
            w.Height = 10;
            w.Top = -2000;
            w.Topmost = true;
            w.ShowInTaskbar = false;
            w.Show();
            w.Close();
        }

        /// <summary>
        /// Any arrangement change makes the last results stale, so the next print recalculates
        /// first.
        /// </summary>
        void arrangementService_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            this.PrintCanExecute = false;
        }

        /// <summary>
        /// Results now exist, so printing needs no new calculation and delete becomes available.
        /// </summary>
        void cal_Calculated(object sender, EventArgs e)
        {
            this.PrintCanExecute = true;
            this.isCleared = false;
        }

        /// <summary>
        /// No results remain: the next print recalculates, and delete is disabled.
        /// </summary>
        private void calcultaion_Cleared(object sender, EventArgs e)
        {
            this.PrintCanExecute = false;
            this.isCleared = true;
        }

        /// <summary>
        /// Does nothing in Auto mode or when SecurityQuestion returns false. Otherwise it clears
        /// the data, the file name, the title and the view, and adds a new element when the NEW
        /// option is set.
        /// </summary>
        private void NewCmd_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            if (!this.IsMBControled && AppLoadSave.SecurityQuestion())
            {
                AppData.Clear();
                AppLoadSave.FileName = "";
                SetWindowText();

                IViewController cntrl = ApplicationServices.GetInstance().GetService(typeof(IViewController)) as IViewController;
                cntrl.Clear();

                if(ApplicationServices.GetInstance().GetService<IOptionsService>().CreatePositions.Value == ECreatePositionsWith.NEW)
                    ApplicationServices.GetInstance().GetService<IDataElementService>().Add(cntrl.Model as SellaVia.Data.StructureElement);
            }
        }

        /// <summary>
        /// Blocked while the root data's program mode is Auto.
        /// </summary>
        private void OpenCmd_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            if (!this.IsMBControled)
                AppLoadSave.Load();
        }

        private void CloseCmd_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            this.Close();
        }

        /// <summary>
        /// Save and Save As are both blocked in Auto mode and when the user declines to save an
        /// empty project.
        /// </summary>
        private void SaveCmd_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            if (!this.IsMBControled && IsCheckNullDataOK())
            {
                AppLoadSave.Save();
            }
        }

        private void SaveAsCmd_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            if (!this.IsMBControled && IsCheckNullDataOK())
            {
                AppLoadSave.SaveAs();
            }
        }

        public bool DataChanged()
        {
            return AppData.Changed;
        }

        /// <summary>
        /// Returns true when the root component lists at least one entry. With none it asks,
        /// defaulting to No, and only Yes allows the save. Before the prompt the title is reset to
        /// prefix and description, dropping the file name, and serves as the caption.
        /// </summary>
        private bool IsCheckNullDataOK()
        {
            if (AppData.RootComponent.List.Count == 0)
            {
                string prodId = (Assembly.GetEntryAssembly().GetCustomAttributes(typeof(AssemblyDescriptionAttribute), false)[0] as AssemblyDescriptionAttribute).Description;
                this.Title = "HDB " + prodId;
                if (MessageBox.Show(Properties.Resources.TheCurrentProjketContainsNoDataShouldItBeSavedAnyway, this.Title, MessageBoxButton.YesNo, MessageBoxImage.Question,MessageBoxResult.No) != MessageBoxResult.Yes)
                {
                    return false;
                }
            }
            return true;
        }

        #region ILoadSaveDocument Members

        /// <summary>
        /// ILoadSaveDocument entry point. An empty restoration name selects a normal load of
        /// AppLoadSave.FileName.
        /// </summary>
        public bool LoadFile()
        {
            return this.LoadFile(string.Empty);
        }

        /// <summary>
        /// A non-empty argument loads that restoration file and clears FileName; an empty one loads
        /// AppLoadSave.FileName. The view model is detached during the load and put back only if
        /// loading did not set a new one.
        /// </summary>
        private bool LoadFile(string restorationFileName)
        {
            this.Cursor = System.Windows.Input.Cursors.Wait;
            IViewController aViewController = null;
            IModel selectedModel = null;

            try
            {
                // Reset IModel binding on complete system before file is loaded
                aViewController = ApplicationServices.GetInstance().GetService(typeof(IViewController)) as IViewController;
                selectedModel = aViewController.Model;
                aViewController.Clear();
                aViewController.Enabled = false;
                aViewController.Model = null;

                if (restorationFileName.Length > 0)
                {
                    AppData.LoadRestoration(restorationFileName);
                    // Leaving FileName empty makes a later Save go through the load/save service's
                    // own handling of a nameless file rather than overwrite a project file.
                    AppLoadSave.FileName = String.Empty;
                }
                else
                {
                    AppData.Load(AppLoadSave.FileName);
                }
            
                // Reset IModel binding on complete system after file is loaded
                if (aViewController.Model == null)
                {
                    aViewController.Model = selectedModel;
                }
                aViewController.Enabled = true;
                aViewController.Refresh();

                // Cleared after the load and refresh so the loaded project starts with no unsaved
                // changes.
                AppData.Changed = false;

                // A calculation is started only when the selected element is a position.
                if (AppData.SelectedElement is HDBPosition)
                {
                    aViewController.StartCalculation();
                }

                SetWindowText();
                this.Cursor = System.Windows.Input.Cursors.Arrow;
                return (true);
            }
            catch (Exception exc)
            {
                // On failure the view is re-enabled with its previous model so the window stays
                // usable, and false is returned after the error message.
                this.Cursor = System.Windows.Input.Cursors.Arrow;
                if (aViewController != null)
                {
                    if (aViewController.Model == null)
                    {
                        aViewController.Model = selectedModel;
                    }
                    aViewController.Enabled = true;
                    aViewController.Refresh();
                }
                MessageBox.Show(exc.Message, exc.Source, MessageBoxButton.OK, MessageBoxImage.Error);
                return (false);
            }
        }

        /// <summary>
        /// Writes the root data to AppLoadSave.FileName, updates the title and clears the dirty
        /// flag; on an exception it shows the message, returns false and leaves the dirty flag set.
        /// </summary>
        public bool SaveFile()
        {
            this.Cursor = System.Windows.Input.Cursors.Wait;
            try
            {
                AppData.Save(AppLoadSave.FileName);

                SetWindowText();
                this.Cursor = System.Windows.Input.Cursors.Arrow;
                AppData.Changed = false;
                return (true);
            }
            catch (Exception exc)
            {
                this.Cursor = System.Windows.Input.Cursors.Arrow;
                MessageBox.Show(exc.Message, exc.Source, MessageBoxButton.OK, MessageBoxImage.Error);
                return (false);
            }
        }



        #endregion
        
        /// <summary>
        /// The close is decided first and only a close that goes ahead deactivates plug-ins, stores
        /// placement and last position, saves the settings and destroys the services; that order
        /// keeps every service alive until its last use.
        /// </summary>
        void Window_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            if (isWindow_Loaded)
            {
                e.Cancel = true;
                return;
            }
            // In Auto start mode the data is saved through the ImbAECService singleton and the
            // close is not cancelled here.
            if (HdbData.StartProgramMode == EnumDictionary.ProgramMode.Auto)
            {
                SOLRITO.Project.ApplicationServices.getSingletonService<ImbAECService>().Save();
            }
            else
            {
                // A false answer from SecurityQuestion keeps the window open and skips all
                // teardown below.
                e.Cancel = !AppLoadSave.SecurityQuestion();
            }

            if (!e.Cancel)
            {
                IPlugInService service = ApplicationServices.GetInstance().GetService(typeof(IPlugInService)) as IPlugInService;
                if (service != null)
                {
                    if (service.List != null && service.List.Count > 0)
                    {
                        // Every registered plug-in is deactivated before the services are
                        // destroyed.
                        for (int i = 0; i < service.List.Count; i++)
                        {
                            service.List[i].PlugIn.DeActivate();
                        }
                    }
                }

                SaveSettings();

                IOptionsService cntrl = ApplicationServices.GetInstance().GetService(typeof(IOptionsService)) as IOptionsService;
                // The current position is stored as XML under Options/LastPosition only for the
                // LASTSETTINGS start; Window_Loaded reads it back on the next run.
                if (cntrl != null && cntrl.ProgramStartType.Value == EnumDictionary.ProgramStartType.LASTSETTINGS)
                {
                    var vc = ApplicationServices.GetInstance().GetService(typeof(IViewController)) as IViewController;
                    var pos = vc != null ? vc.Model as HDBPosition : null;
                    if (pos != null)
                    {
                        var posxml = pos.GetXML();
                        SellaVia.Setting.SetValue("Options", "LastPosition", posxml);
                    }
                }
                // Settings are written to storage before the services are destroyed, the last step
                // of a close.
                SellaVia.Setting.Save();
                ApplicationServices.Destroy();
            }
        }

        private void PrintCmd_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            if (Printing != null)
            {
                // Without a finished calculation since the last change, a calculation is started
                // first; preview and image export follow the same rule.
                if (!this.PrintCanExecute)
                {
                    ICalculationService cal = ApplicationServices.GetInstance().GetService(typeof(ICalculationService)) as ICalculationService;
                    if (cal != null)
                    {
                        cal.Start();
                    }
                }
                Printing.Print(EPrintSubject.Results);
            }
        }

        private void PrintPreviewCmd_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            if (Printing != null)
            {
                if (!this.PrintCanExecute)
                {
                    ICalculationService cal = ApplicationServices.GetInstance().GetService(typeof(ICalculationService)) as ICalculationService;
                    if (cal != null)
                    {
                        cal.Start();
                    }
                }
                Printing.PreView(EPrintSubject.Results);
            }
        }

        /// <summary>
        /// Print and preview stay enabled whenever a printing service exists, whether or not
        /// results are present.
        /// </summary>
        private void PrintCmd_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = Printing != null;
        }

        /// <summary>
        /// Clears the calculation results and refreshes the view through its IController interface.
        /// </summary>
        private void DeleteCmd_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            if (calculation != null)
            {
                calculation.Clear();
            }
            ((ApplicationServices.GetInstance().GetService(typeof(IViewController)) as IViewController) as IController).Refresh();
        }

        private void DeleteCmd_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            // Enabled only between a Calculated event and the next Cleared event.
            e.CanExecute = !this.isCleared;
        }
        private void PartsList_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            var mgr = ApplicationServices.GetInstance().GetService(typeof(IPartsListManager)) as IPartsListManager;
            if (mgr != null)
            {
                // The command parameter is passed to the manager unchanged; nothing happens when
                // no parts-list manager is registered.
                mgr.Show(e.Parameter);
            }
        }

        private void About_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            AboutWindow win = new AboutWindow();
            win.ShowDialog();
        }

        private void Registration_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            var sr = SellaVia.SoftReg.SRFactory.SoftReg();
            var frm = new SellaVia.SoftRegAuto.frmRegistration(sr, false, false, true, false, "");
            frm.ShowDialog();
        }

        private void ContactCmd_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            SellaVia.Contact.DalnonoContact.Show();
        }

        private void LogCmd_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            SellaVia.WPF.Controlls.LogDialog.LogDialog dlg = new SellaVia.WPF.Controlls.LogDialog.LogDialog();
            dlg.DisplayRelative("HDB.log");
        }

        private void PageSettingsCmd_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            if (Printing != null)
            {
                Printing.PageSettings();
            }
        }

        private void OrderListCmd_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            var mgr = ApplicationServices.GetInstance().GetService(typeof(IOrderListService)) as IOrderListService;
            if (mgr != null)
            {
                mgr.Show(e.Parameter);
            }
        }

        /// <summary>
        /// Enabled only under a culture whose name starts with "de", such as "de-CH"; a name
        /// shorter than two characters, as for the invariant culture, disables it.
        /// </summary>
        private void TenderSpecificationCmd_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            if (System.Threading.Thread.CurrentThread.CurrentCulture.Name.Length < 2)
            {
                e.CanExecute = false;
            }
            else
            {
                e.CanExecute = System.Threading.Thread.CurrentThread.CurrentCulture.Name.Substring(0, 2).Equals("de");
            }
        }

        /// <summary>
        /// Opens the catalogue web page through the shell only when the culture name starts with
        /// "de".
        /// </summary>
        private void TenderSpecificationCmd_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            if (System.Threading.Thread.CurrentThread.CurrentCulture.Name.Substring(0,2) == "de")
            {
                System.Diagnostics.Process.Start("http://www.ausschreiben.de/online/katalog/dalnono/dalnono.php");
            }
        }

        private void UpdateCheckCmd_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            // The entry assembly's version is passed to the update dialog.
            Version ve = Assembly.GetEntryAssembly().GetName().Version;
            SellaVia.Update.WpfDialog.UpdateWindow upd = new SellaVia.Update.WpfDialog.UpdateWindow();
            upd.ShowDialog(ve);
        }
        
        private void PlusOptions_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            var mgr = ApplicationServices.GetInstance().GetService(typeof(IPlusService)) as IPlusService;
            if (mgr != null)
            {
                mgr.ShowOptionsDialogWindow();
            }
        }

        private void PlusOptions_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            var mgr = ApplicationServices.GetInstance().GetService(typeof(IPlusService)) as IPlusService;
            // Enabled only when a plus service is registered and reports IsUnlock.
            e.CanExecute = (mgr != null) && mgr.IsUnlock;
        }
        
        private void OptionsCmd_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            var dlg = ApplicationServices.GetInstance().GetService(typeof(IOptionsService)) as IOptionsService;
            if (dlg != null)
            {
                dlg.ShowDialog();
            }
        }

        /// <summary>
        /// True when the root data's ProgramMode is Auto; it blocks New, Open, Save and Save As.
        /// </summary>
        protected bool IsMBControled
        {
            get
            {
                return (SOLRITO.Project.ApplicationServices.getSingletonService<SOLRITO.Contracts.IDataElementService>().Root as HdbData).ProgramMode == EnumDictionary.ProgramMode.Auto;
            }
        }

        private void PrintExportCmd_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            var cnt = ApplicationServices.GetInstance().GetService(typeof(IPrintingService)) as IPrintingService;
            if (cnt != null)
            {
                if (!this.PrintCanExecute)
                {
                    ICalculationService cal = ApplicationServices.GetInstance().GetService(typeof(ICalculationService)) as ICalculationService;
                    if (cal != null)
                    {
                        cal.Start();
                    }
                }
                // The chosen file name goes to PrintImage unchanged; cancelling the dialog writes
                // nothing, although a calculation may already have started.
                var dlg = new System.Windows.Forms.SaveFileDialog();
                dlg.Filter = "PNG files (*.png)|*.png|JPG files (*.jpg)|*.jpg|GIF files (*.gif)|*.gif|EMF files (*.emf)|*.emf";
                if(dlg.ShowDialog()==System.Windows.Forms.DialogResult.OK)
                    cnt.PrintImage(EPrintSubject.Results, dlg.FileName);
            }
        }
    }
}
