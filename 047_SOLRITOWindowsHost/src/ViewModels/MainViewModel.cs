/*
 * Runs the host's main window. It resolves shared application services once, binds the routed
 * application and program commands to handlers, and follows the window's lifetime. New, Open, Save
 * and Save As go through a load/save service that was created with this instance as its document.
 * Startup is deferred until after the window's Loaded event; it restores window geometry and the
 * last position, then a restoration file or a command-line file. Closing asks for confirmation,
 * saves settings and destroys the services, while calculation events keep two flags that gate
 * printing, calculation deletion and CAD export.
 */
namespace SOLRITO.Windows.Host.ViewModels
{
    using ASFrame.IO;
    using SellaVia.Common;
    using IDesignCodeService = SOLRITO.Contracts.IDesignCodeService;
    using SellaVia.Data;
    using SellaVia.Update.WpfDialog;
    using SOLRITO.Contracts;
    using EnumDictionary = SOLRITO.Contracts.EnumDictionary;
    using SOLRITO.Project;
    using SOLRITO.ViewModel;
    using System;
    using System.ComponentModel;
    using System.Diagnostics;
    using System.Globalization;
    using System.IO;
    using System.Reflection;
    using System.Text.RegularExpressions;
    using System.Threading;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Input;
    using System.Windows.Threading;
    using SOLRITO.Windows.Commands;
    using Pririra.Contracts;
    using Telerik.Windows.Controls.Navigation;
    using ASFrame.Extensions;
    using SellaVia.WPF.Controlls.LogDialog;
    using SOLRITO.Excel;
    using SellaVia.Contact;
    using SellaVia;
    /// <summary>
    /// Acts as the document for the load/save service and holds the command bindings that the
    /// constructor also registers for the MainWindow class.
    /// </summary>
    class MainViewModel : ViewModelBase, INotifyPropertyChanged, ILoadSaveDocument
    {
        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Created in the constructor with this instance passed in; its FileName is the current
        /// project path and is empty after New and after loading a restoration file.
        /// </summary>
        private ILoadSaveService loadSaveService;
        /// <summary>
        /// The root data element, cast to StructureData once; the command CanExecute checks read it
        /// again as HdbData.
        /// </summary>
        private StructureData AppData;
        /// <summary>
        /// Its Model is the position being edited; loading detaches that model and puts it back
        /// when the load leaves none.
        /// </summary>
        private IViewController viewController;
        /// <summary>
        /// True only while the deferred startup in Window_Loaded runs; Window_Closing cancels any
        /// close request during that time.
        /// </summary>
        private bool isWindow_Loaded;
        /// <summary>
        /// Starts true because no calculation exists yet; the Calculation Cleared and Calculated
        /// events set it, and it gates DeleteCalculation and CADExport.
        /// </summary>
        private bool isCleared = true;
        /// <summary>
        /// Must run while Application.Current.MainWindow is already set, because the constructor
        /// ends by subscribing to that window's events; the services resolved here stay fixed for
        /// the object's life.
        /// </summary>
        public MainViewModel()
        {
            // Get the DataElementService and object here, so it is not neccessary in every method.
            AppData = (StructureData)ApplicationServices.getSingletonService<IDataElementService>().Root;
            viewController = ApplicationServices.Instance.GetService<IViewController>();
            Printing = ApplicationServices.GetInstance().GetService(typeof(IPrintingService)) as IPrintingService;
            Calculation = ApplicationServices.GetInstance().GetService(typeof(ICalculationService)) as ICalculationService;


            // The open filter offers .xlsx but the save filter does not; the Save handler relies
            // on that difference to send imported spreadsheets to Save As.
            loadSaveService = Factory.GetLoadSaveService(this);
            loadSaveService.Filter = "HDB (*.hdb)|*.hdb|XML Files (*.xml)|*.xml|Excel (*.xlsx)|*.xlsx";
            loadSaveService.SaveFileDialogFilter = "HDB (*.hdb)|*.hdb|XML Files (*.xml)|*.xml;";
            // New, Open and Save As are enabled only when both the current and the start program
            // mode are the stand-alone mode (Steel). Save and Close carry no CanExecute and are always enabled.
            this.CommandBindings.Add(new CommandBinding(ApplicationCommands.New, ApplicationCommandsNew_Executed, (s, e) => { e.CanExecute = AppData != null && (AppData as HdbData).ProgramMode == EnumDictionary.ProgramMode.Steel && HdbData.StartProgramMode == EnumDictionary.ProgramMode.Steel; }));
            this.CommandBindings.Add(new CommandBinding(ApplicationCommands.Open, ApplicationCommandsOpen_Executed, (s, e) => { e.CanExecute = AppData != null && (AppData as HdbData).ProgramMode == EnumDictionary.ProgramMode.Steel && HdbData.StartProgramMode == EnumDictionary.ProgramMode.Steel; }));
            this.CommandBindings.Add(new CommandBinding(ApplicationCommands.Save, ApplicationCommandsSave_Executed));
            this.CommandBindings.Add(new CommandBinding(ApplicationCommands.SaveAs, ApplicationCommandsSaveAs_Executed, (s, e) => { e.CanExecute = AppData != null && (AppData as HdbData).ProgramMode == EnumDictionary.ProgramMode.Steel && HdbData.StartProgramMode == EnumDictionary.ProgramMode.Steel; }));
            this.CommandBindings.Add(new CommandBinding(ApplicationCommands.Close, ApplicationCommandsClose_Executed));
            // Print is enabled whenever a printing service exists; stale results are dealt with in
            // the handler by starting a calculation first.
            this.CommandBindings.Add(new CommandBinding(ApplicationCommands.Print, ApplicationCommandsPrint_Executed, ApplicationCommandsPrint_CanExecute));
            this.CommandBindings.Add(new CommandBinding(ApplicationCommands.PrintPreview, ApplicationCommandsPreview_Executed));
            this.CommandBindings.Add(new CommandBinding(SOLRITOCommands.PrintExport, HDBCommandsPrintExport_Executed));
            this.CommandBindings.Add(new CommandBinding(SOLRITOCommands.PageSettings, HDBCommandsPageSettings_Executed));
            this.CommandBindings.Add(new CommandBinding(SOLRITOCommands.PartsList, HDBCommandsPartsList_Executed));
            this.CommandBindings.Add(new CommandBinding(SOLRITOCommands.OrderList, HDBCommandsOrderList_Executed));
            this.CommandBindings.Add(new CommandBinding(SOLRITOCommands.Calculation, HDBCommandsCalculation_Executed, HDBCommandsCalculation_CanExecute));
            this.CommandBindings.Add(new CommandBinding(SOLRITOCommands.DeleteCalculation, HDBCommandsDeleteCalculation_Executed, HDBCommandsDeleteCalculation_CanExecute));
            this.CommandBindings.Add(new CommandBinding(SOLRITOCommands.Apply, HDBCommandsApply_Executed, HDBCommandsApply_CanExecute));
            this.CommandBindings.Add(new CommandBinding(SOLRITOCommands.TenderSpecification, HDBCommandsTenderSpecification_Executed, HDBCommandsTenderSpecification_CanExecute));
            this.CommandBindings.Add(new CommandBinding(SOLRITOCommands.Options, HDBCommandsOptions_Executed));
            this.CommandBindings.Add(new CommandBinding(SOLRITOCommands.Contact, HDBCommandsContact_Executed));
            this.CommandBindings.Add(new CommandBinding(SOLRITOCommands.UpdateCheck, HDBCommandsUpdateCheck_Executed));
            this.CommandBindings.Add(new CommandBinding(SOLRITOCommands.About, HDBCommandsAbout_Executed));
            this.CommandBindings.Add(new CommandBinding(SOLRITOCommands.Log, HDBCommandsLog_Executed));
            // CAD export uses its CanExecute to require a successful calculation, and plus options
            // require an unlocked plus service.
            this.CommandBindings.Add(new CommandBinding(SOLRITOCommands.CADExport, HDBCommandsCADExport_Executed, HDBCommandsCADExport_CanExecute));
            this.CommandBindings.Add(new CommandBinding(CommandProvider.cmdPlusOptions, HDBCommandsPlusOptions_Executed, HDBCommandsPlusOptions_CanExecute));
            this.CommandBindings.Add(new CommandBinding(SOLRITOCommands.RefreshAllPositions, HDBCommandsOrderList_RefreshAllPositions));

            // Class-level registration makes the routed commands handled in every host MainWindow,
            // whose elements the commands are raised from.
            foreach (CommandBinding binding in this.CommandBindings)
            {
                // Register the CommandBinding
                CommandManager.RegisterClassCommandBinding(typeof(MainWindow), binding);
            }

            // Loaded triggers the deferred startup and Closing runs the shutdown sequence, both on
            // the main window that exists at construction time.
            Application.Current.MainWindow.Closing += Window_Closing;
            Application.Current.MainWindow.Loaded += Window_Loaded;
        }

        /// <summary>
        /// The initializer runs before the constructor body, so the collection is ready when the
        /// bindings are added.
        /// </summary>
        public CommandBindingCollection CommandBindings { get; private set; } = new CommandBindingCollection();

        /// <summary>
        /// Returns the root data's dirty flag; successful loads and saves and the end of startup
        /// set it back to false.
        /// </summary>
        public bool DataChanged()
        {
            return AppData.Changed;
        }

        /// <summary>
        /// Queues the real load on the dispatcher and returns true at once, so the result does not
        /// show whether loading succeeded. After the queued load it starts the result update
        /// process if that singleton service is registered.
        /// </summary>
        public bool LoadFile()
        {
            Application.Current.Dispatcher.BeginInvoke((Action)(() =>
            {
                // The empty string selects a normal load from loadSaveService.FileName instead of
                // a restoration file.
                LoadFile(string.Empty);
                IResultUpdateProcessService resultUpdateProcessService = ApplicationServices.getSingletonService<IResultUpdateProcessService>();
                resultUpdateProcessService?.StartUpdate();
            }));

            return true;
        }
         
        private bool LoadFile(string restorationFileName)
        {
            Application.Current.MainWindow.Cursor = Cursors.Wait;
            IModel model = null;
            try
            {
                // The current model is kept for restoring later; the controller is cleared,
                // disabled and detached first, so the view does not react to partly loaded data.
                model = viewController.Model;
                viewController.Clear();
                viewController.Enabled = false;
                viewController.Model = null;

                // A non-empty name means a restoration file; FileName is then cleared so the
                // loaded data is no longer tied to the previous file name.
                if (restorationFileName.Length > 0)
                {
                    AppData.LoadRestoration(restorationFileName);
                    loadSaveService.FileName = string.Empty;
                }
                else
                {
                    // The extension test is exact and case-sensitive: "plan.xlsx" goes to the
                    // importer, while "plan.XLSX" or "plan.xml" go to AppData.Load.
                    if (new FileInfo(loadSaveService.FileName).Extension == ".xlsx")
                        new Importer().Load(loadSaveService.FileName);
                    else
                        AppData.Load(loadSaveService.FileName);
                }

                if (viewController.Model is null)
                    viewController.Model = model;

                viewController.Enabled = true;
                viewController.Refresh();

                // Changed is cleared after the refresh, so changes raised while loading do not
                // count as unsaved edits; a selected position has its calculation started right
                // away.
                AppData.Changed = false;
                if (AppData.SelectedElement is HDBPosition)
                    viewController.StartCalculation();

                Application.Current.MainWindow.Cursor = Cursors.Arrow;

                return true;
            }
            catch (Exception e)
            {
                // On failure the previous model is reattached only if none is set, the view is
                // re-enabled, and the exception message is shown with its source as the caption;
                // Changed is left as it was.
                if (viewController.Model is null)
                    viewController.Model = model;
                viewController.Enabled = true;
                viewController.Refresh();
                Application.Current.MainWindow.Cursor = Cursors.Arrow;
                MessageBox.Show(e.Message, e.Source, MessageBoxButton.OK, MessageBoxImage.Stop);
                return false;
            }
        }

        public bool SaveFile()
        {
            Application.Current.MainWindow.Cursor = Cursors.Wait;
            try
            {
                // In allplan mode, saving is delegated to the host service and no local file
                // is written.
                if (ApplicationServices.GetInstance().GetService<IDataElementService>().Root is HdbData hdbData
                    && hdbData.ProgramMode == EnumDictionary.ProgramMode.allplan
                    && ApplicationServices.GetInstance().GetService(typeof(IAllPlanService)) is IAllPlanService allPlanService)
                {
                    allPlanService.Save.Execute(null);
                    return true;
                }

                // Writes to the current FileName, and only after a successful write is Changed
                // cleared; any exception shows a message and returns false.
                AppData.Save(loadSaveService.FileName);
                Application.Current.MainWindow.Cursor = Cursors.Arrow;

                AppData.Changed = false;
                return true;
            }
            catch (Exception e)
            {
                Application.Current.MainWindow.Cursor = Cursors.Arrow;
                MessageBox.Show(e.Message, e.Source, MessageBoxButton.OK, MessageBoxImage.Stop);
                return false;
            }
        }

        private bool IsCheckNullDataOK()
        {
            // Only an empty root component triggers the question; the caption is "HDB " plus the
            // entry assembly's description attribute, and the answer defaults to No. Anything but
            // Yes returns false.
            if (AppData.RootComponent.List.Count == 0)
            {
                object[] attributes = Assembly.GetEntryAssembly().GetCustomAttributes(typeof(AssemblyDescriptionAttribute), false);
                string Description = ((AssemblyDescriptionAttribute)attributes[0]).Description;
                string cap = "HDB " + Description;
                MessageBoxResult rslt = MessageBox.Show("The current Projket contains no data. Should it be saved anyway?", cap, MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.No);

                if (rslt != MessageBoxResult.Yes)
                    return false;
            }
            return true;
        }

        #region run commands
        /// <summary>
        /// The project is reset only when SecurityQuestion returns true. With NEW (separate buttons), the
        /// current model becomes the first position again.
        /// </summary>
        private void ApplicationCommandsNew_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            if (loadSaveService.SecurityQuestion())
            {
                // FileName is cleared before the data, so the next Save runs through the save
                // service with no target file.
                loadSaveService.FileName = string.Empty;
                AppData.Clear();
                viewController.Clear();
                if (ApplicationServices.GetInstance().GetService<IOptionsService>().CreatePositions.Value == ECreatePositionsWith.NEW)
                {
                    var app = ApplicationServices.GetInstance().GetService<IDataElementService>();
                    app.Add(viewController.Model as StructureElement, true, false);
                }
            }
        }

        private void ApplicationCommandsOpen_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            // The service chooses the file itself; it was created with this instance as its
            // document.
            loadSaveService.Load();
        }

        private void ApplicationCommandsSave_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            if (IsCheckNullDataOK())
            {
                // If the file's extension is missing from the save filter, the file can't be
                // written back in its own format, so Save falls back to Save As. For example,
                // "beam.xlsx" has ".xlsx", which is not in the filter, so SaveAs runs, while
                // "beam.hdb" is saved directly. The test is a case-sensitive substring search over
                // the whole filter string.
                if (!String.IsNullOrEmpty(loadSaveService.FileName))
                {
                    FileInfo fi = new FileInfo(loadSaveService.FileName);
                    if (!loadSaveService.SaveFileDialogFilter.Contains(fi.Extension))
                    {
                        loadSaveService.SaveAs();
                        return;
                    }
                }
                // Also reached when FileName is empty, leaving an unnamed project to the save
                // service.
                loadSaveService.Save();
            }
        }

        private void ApplicationCommandsSaveAs_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            if (IsCheckNullDataOK())
            {
                loadSaveService.SaveAs();
            }
        }

        private void ApplicationCommandsClose_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            // Closing the window raises Window_Closing, which handles the confirmation and
            // cleanup.
            Application.Current.MainWindow.Close();
        }

        private void ApplicationCommandsPreview_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            if (Printing != null)
            {
                // If no calculated result is marked current, a calculation is started first so the
                // preview shows results.
                if (!PrintCanExecute && Calculation != null)
                    Calculation.Start();

                Printing.PreView(EPrintSubject.Results);
            }
        }
        private void ApplicationCommandsPrint_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            if (Printing != null)
            {
                // Same order as the preview: calculate first if results are not current, then
                // print.
                if (!PrintCanExecute && Calculation != null)
                    Calculation.Start();

                Printing.Print(EPrintSubject.Results);
            }
        }

        private void ApplicationCommandsPrint_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = Printing != null;
        }


        private void HDBCommandsTenderSpecification_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            // Runs only for cultures whose name starts with "de"; CanExecute enables the command
            // only for names at least two characters long, so Substring has enough characters.
            if (Thread.CurrentThread.CurrentCulture.Name.Substring(0, 2) == "de")
            {
                Process.Start("http://www.ausschreiben.de/online/katalog/dalnono/dalnono.php");
            }
        }

        private void HDBCommandsTenderSpecification_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            // The length check keeps Substring from throwing for the invariant culture, whose name
            // is empty.
            e.CanExecute = Thread.CurrentThread.CurrentCulture.Name.Length >= 2 && Thread.CurrentThread.CurrentCulture.Name.Substring(0, 2).Equals("de");
        }

        private void HDBCommandsOrderList_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            IOrderListService orderList = ApplicationServices.GetInstance().GetService(typeof(IOrderListService)) as IOrderListService;
            if (orderList != null)
            {
                // The command parameter is passed through unchanged, so the caller decides what
                // the list shows.
                orderList.Show(e.Parameter);
            }
        }

        private void HDBCommandsPartsList_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            IPartsListManager partsList = ApplicationServices.GetInstance().GetService(typeof(IPartsListManager)) as IPartsListManager;
            if (partsList != null)
            {
                partsList.Show(e.Parameter);
            }
        }

        private void HDBCommandsPageSettings_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            if (Printing != null)
            {
                Printing.PageSettings();
            }
        }

        private void HDBCommandsPrintExport_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            // Resolves the printing service again instead of using Printing, applies the same
            // calculate-first step, then writes the results image to the chosen file.
            IPrintingService printingService = ApplicationServices.GetInstance().GetService(typeof(IPrintingService)) as IPrintingService;
            if (printingService != null)
            {
                if (!PrintCanExecute && Calculation != null)
                    Calculation.Start();

                var sfd = new System.Windows.Forms.SaveFileDialog();
                sfd.Filter = "PNG files (*.png)|*.png|JPG files (*.jpg)|*.jpg|GIF files (*.gif)|*.gif|EMF files (*.emf)|*.emf";

                if (sfd.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                {
                    printingService.PrintImage(EPrintSubject.Results, sfd.FileName);
                }
            }
        }

        private void HDBCommandsOptions_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            IOptionsService optionsService = ApplicationServices.GetInstance().GetService(typeof(IOptionsService)) as IOptionsService;
            if (optionsService != null)
            {
                optionsService.ShowDialog();
            }
        }
        private void HDBCommandsLog_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            LogDialog ld = new SellaVia.WPF.Controlls.LogDialog.LogDialog();
            ld.DisplayRelative("HDB.log");
        }

        private void HDBCommandsAbout_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            AboutWindow about = new AboutWindow();
            about.ShowDialog();
        }

        private void HDBCommandsUpdateCheck_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            // The running entry assembly's version is passed to the update window.
            Version myVersion = Assembly.GetEntryAssembly().GetName().Version;
            var updateWindow = new UpdateWindow();
            updateWindow.ShowDialog(myVersion);
        }
        private void HDBCommandsContact_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            DalnonoContact.Show();
        }

        private void HDBCommandsPlusOptions_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            if (ApplicationServices.GetInstance().GetService(typeof(IPlusService)) is IPlusService plusService)
            {
                plusService.ShowOptionsDialogWindow();
            }
        }

        private void HDBCommandsPlusOptions_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            var plusService = ApplicationServices.GetInstance().GetService(typeof(IPlusService)) as IPlusService;
            // Enabled only when the plus service is registered and reports IsUnlock.
            e.CanExecute = (plusService != null) && plusService.IsUnlock;
        }

        private void HDBCommandsApply_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            // The current model is cast directly to HDBPosition, so any other model type throws
            // here. posToReplace is looked up before the mode split but used only in Apply mode.
            HDBPosition tmpPos = (HDBPosition)ApplicationServices.GetInstance().GetService<IViewController>().Model;
            StructureElement posToReplace = AppData.CurrentComponentContains(tmpPos.Position);//für die Prüfung ob bereits eine Pos. mit gleicher Nr vorhanden ist

            ViewController hdbcontroller = ApplicationServices.GetInstance().GetService<IViewController>() as ViewController;
            ECreatePositionsWith posOptions = ApplicationServices.GetInstance().GetService<IOptionsService>().CreatePositions.Value;
            // With NEW (separate buttons), an already selected position is edited in place; otherwise the
            // model is added as a new one.
            if (posOptions == ECreatePositionsWith.NEW)
            {
                if (AppData.SelectedElement is StructurePosition)//bearbeiten, wenn SelectedElement != null (Pos. wurde schon einmal hinzugefügt)
                {
                    // flag becomes true only when the user answers No to the duplicate-name
                    // question. A Yes, or no duplicate at all, lets the rename and replacement go
                    // ahead. For example, renaming the selected "2" to an existing "1" with Yes
                    // leaves two elements named "1".
                    bool flag = false;
                    foreach (StructureElement el in AppData.CurrentComponent.List)
                    {
                        if (el.Text == tmpPos.Text && !el.Equals(AppData.SelectedElement))//überprüft ob es in der aktuellen Komponente bereits eine Pos. mit gleicher Nr gibt
                        {
                            if (MessageBox.Show(SellaVia.Design.Text.PositionWithSameNameAlreadyExists, SellaVia.Design.Text.Information, MessageBoxButton.YesNo, MessageBoxImage.Question) != MessageBoxResult.No)
                            {
                                break;
                            }
                            else
                            {
                                flag = true;
                                break;
                            }
                        }
                    }
                    if (!flag)//wenn keine Pos. mit gleicher Nr gefunden wurde, soll die Operation fortgesetzt werden
                    {
                        (AppData.SelectedElement as StructureElement).Text = tmpPos.Text;
                        hdbcontroller.ReplaceDataElement(AppData.SelectedElement as StructureElement, tmpPos);
                    }
                }
                else
                {
                    // No position is selected yet, so the edited model is added as a new element.
                    hdbcontroller.Add(tmpPos);
                }
            }
            else//Apply-Mode
            {
                // An existing element with the same position number is overwritten only after a
                // Yes; with No nothing changes.
                if (posToReplace != null)
                {
                    if (MessageBox.Show(SellaVia.Design.Text.OverwritePositionQuestion, SellaVia.Design.Text.Information, MessageBoxButton.YesNo, MessageBoxImage.Asterisk) == MessageBoxResult.Yes)
                    {
                        hdbcontroller.ReplaceDataElement(posToReplace, tmpPos);
                    }
                }
                else
                {
                    hdbcontroller.Add(tmpPos);
                }
            }
        }
        private void HDBCommandsCalculation_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            if (Calculation != null)
                Calculation.Start();
        }
        private void HDBCommandsApply_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = true;
        }
        private void HDBCommandsCalculation_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = true;
        }
        private void HDBCommandsDeleteCalculation_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            // Enabled while a calculation result exists, that is, after Calculated and before
            // Cleared.
            e.CanExecute = !isCleared;
        }
        private void HDBCommandsDeleteCalculation_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            if (Calculation != null)
                Calculation.Clear();
        }
        private void HDBCommandsCADExport_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            IGraphicService graphicService = ApplicationServices.GetInstance().GetService(typeof(IGraphicService)) as IGraphicService;

            // For the HCC product only DXF is offered, through the graphic service. Other products
            // offer .cad and .dxf through the pririra service. A .dxf name, compared in lower
            // case, goes to the graphic service if one is registered; every other case goes to
            // CADExport.
            if (Position.Common.Product == EProduct.HCC)
            {
                if (graphicService != null)
                {
                    var sfd = new System.Windows.Forms.SaveFileDialog();
                    // The default name comes from the position number, with characters not allowed
                    // in file names replaced by "_", so position "A/3" gives "Position A_3".
                    sfd.FileName = Regex.Replace(string.Format("Position {0}", Position.Position), @"\\|\/|\:|\*|\?|\""|\||\<|\>", "_");
                    sfd.Filter = "DXF files (*.dxf)|*.dxf";

                    if (sfd.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                    {
                        graphicService.DXFExport(sfd.FileName);
                    }
                }
            }
            else
            {
                IPririraService pririraServ = ApplicationServices.GetInstance().GetService(typeof(IPririraService)) as IPririraService;
                if (pririraServ != null)
                {
                    var sfd = new System.Windows.Forms.SaveFileDialog();
                    sfd.FileName = Regex.Replace(string.Format("Position {0}", Position.Position), @"\\|\/|\:|\*|\?|\""|\||\<|\>", "_");
                    sfd.Filter = "CAD files (*.cad)|*.cad|DXF files (*.dxf)|*.dxf";

                    if (sfd.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                    {
                        if (Path.GetExtension(sfd.FileName).ToLower().Equals(".dxf") && graphicService != null)
                        {
                            graphicService.DXFExport(sfd.FileName);

                        }
                        else
                        {
                            pririraServ.CADExport(sfd.FileName);
                        }
                    }
                }
            }
        }

        private void HDBCommandsCADExport_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            // Requires a calculation service, an uncleared result and a calculation status of OK.
            e.CanExecute = !isCleared && Calculation != null && Calculation.Status.OK;
        }

        private void HDBCommandsOrderList_RefreshAllPositions(object sender, ExecutedRoutedEventArgs e)
        {
            IResultUpdateProcessService resultUpdateProcessService = ApplicationServices.getSingletonService<IResultUpdateProcessService>();
            // Does nothing when the result update service is not registered.
            resultUpdateProcessService?.Refresh();
        }

        private void FastUpdateLayout()
        {
            // Shows a 10 by 10 topmost window at Top -2000, not in the taskbar, and closes it at
            // once; it is called at the start of the deferred startup.
            Window window = new Window
            {
                Width = 10,
                Height = 10,
                Top=-2000,
                Topmost = true,
                ShowInTaskbar = false,
            };
            window.Show();
            window.Close();
        }

        #endregion
        #region event handling
        private void Window_Loaded(object sender, RoutedEventArgs e)
        {
            // The whole startup is queued on the dispatcher, so it runs after the Loaded event has
            // returned; isWindow_Loaded blocks closing until the last step.
            Application.Current.Dispatcher.BeginInvoke((Action)(() =>
            {
                isWindow_Loaded = true;
                FastUpdateLayout();

                // Window geometry is restored before any data is loaded.
                InitSettings();
                IViewController view = ApplicationServices.GetInstance().GetService(typeof(IViewController)) as IViewController;

                view.Enabled = false;/*  Необходимо блокировать редактирование на время загрузки положения. 
                                                Применяется учитывая особенность фонового режима, при котором 
                                                выбранное положение загружается фоновым образом.*/
                System.Windows.Forms.Application.EnableVisualStyles();

                if (Calculation != null)
                {
                    // Keeps PrintCanExecute and isCleared in step with the calculation: Calculated
                    // marks results current and enables deletion and CAD export, and Cleared
                    // reverses both.
                    Calculation.Cleared += delegate (object s, EventArgs ev)
                    {
                        PrintCanExecute = false;
                        isCleared = true;
                    };

                    Calculation.Calculated += delegate (object s, EventArgs ev)
                    {
                        PrintCanExecute = true;
                        isCleared = false;
                    };
                }

                IArrangementService arrangement = ApplicationServices.GetInstance().GetService(typeof(IArrangementService)) as IArrangementService;
                if (arrangement != null)
                {
                    // Any arrangement property change marks results outdated, so the next print,
                    // preview or image export starts a new calculation first.
                    arrangement.PropertyChanged += delegate (object s, PropertyChangedEventArgs ev)
                    {
                        PrintCanExecute = false;
                    };
                }

                IOptionsService optionsService = ApplicationServices.GetInstance().GetService(typeof(IOptionsService)) as IOptionsService;
                if (optionsService != null)
                {
                    // LastPosition is only written on close under the last-settings start type, so
                    // under the user-defined start a value stored earlier is still applied here.
                    if (optionsService.ProgramStartType.Value == EnumDictionary.ProgramStartType.LASTSETTINGS ||  //Last opened position
                        optionsService.ProgramStartType.Value == EnumDictionary.ProgramStartType.USER_DEFINED)    //Empty position
                    {                        
                        // The stored value is a position's XML written by Window_Closing; when
                        // present it is loaded into the view's model, and the design code service
                        // is then set from that model's design code.
                        string lastPosition = Setting.GetValue<string>("Options", "LastPosition", string.Empty);
                        
                        if (lastPosition.Length > 0)
                        {
                            System.Xml.XmlDocument xml = new System.Xml.XmlDocument();
                            xml.LoadXml(lastPosition);
                            (view.Model as HDBPosition).SetXMLValues(xml.DocumentElement);
                            HDBDesignCode hdbDesignCode = ApplicationServices.GetInstance().GetService(typeof(IDesignCodeService)) as HDBDesignCode;
                            hdbDesignCode.SetCodeAsString((view.Model as HDBPosition).Common.DesignCode);
                        }
                    }
                }

                // With NEW the set-up model is added as the first element, with the flags (true,
                // true) where the New command passes (true, false).
                if (optionsService.CreatePositions.Value == ECreatePositionsWith.NEW)
                {
                    var app = ApplicationServices.GetInstance().GetService<IDataElementService>();
                    app.Add(view.Model as StructureElement, true,true);
                }

                view.Enabled = true;

                view.Refresh();

                // Reset after the initial position is set up, so startup alone does not trigger
                // the unsaved-changes question on close.
                AppData.Changed = false;
                // The start mode chooses the data source. Word loads through the ImbAECService in
                // a further dispatcher call. RIB resolves IRibService, casts it to ImbAECService
                // and loads at once. Every other mode tries a restoration file and then the
                // command line.
                if (HdbData.StartProgramMode == EnumDictionary.ProgramMode.Word)
                {
                    ImbAECService mbAECService = ApplicationServices.getSingletonService<ImbAECService>();
                    Application.Current.Dispatcher.BeginInvoke((Action)(() =>
                    {
                        mbAECService.Load();
                    }));
                }
                else if (HdbData.StartProgramMode == EnumDictionary.ProgramMode.RIB)
                {
                    ImbAECService mbAECService = (ImbAECService)ApplicationServices.getSingletonService<IRibService>();
                    mbAECService.Load();
                }
                else
                {
                    // A restoration file takes precedence; the command line is looked at only when
                    // none is found.
                    FileInfo rst = new SellaVia.Data.WPF.Restoration.Restoration().GetRestorationFileInfo(AppData.RestorationFiles);
                    if (rst != null)
                    {
                        LoadFile(rst.FullName);
                    }
                    else
                    {
                        // GetUpperBound(0) > 0 means at least one argument follows the program
                        // path. Only index 1 is used, and only if it names an existing file;
                        // "app.exe project.hdb", for example, loads project.hdb at Input priority.
                        if (Environment.GetCommandLineArgs().GetUpperBound(0) > 0)
                        {
                            string[] ComLineArgs = Environment.GetCommandLineArgs();
                            if (File.Exists(ComLineArgs[1]))
                            {
                                Application.Current.Dispatcher.BeginInvoke(DispatcherPriority.Input, (Action)delegate ()
                                {
                                    loadSaveService.Load(ComLineArgs[1]);
                                });

                            }
                        }
                    }

                    // The background update check runs only in this branch, never in Word or RIB
                    // start mode, and only when both the program property and the option allow it.
                    if (ProgramProperties.StartWithUpdateCheck && optionsService != null && optionsService.IsSearchForProgramUpdates.Value)
                    {
                        new BackgroundUpdateCheck().Start();
                    }
                }

                // Cleared at the end; the queued Word-mode load and command-line load may still be
                // pending once closing is allowed again.
                isWindow_Loaded = false;
            }));
        }
        private void Window_Closing(object sender, CancelEventArgs e)
        {
            // Close requests during the deferred startup are cancelled outright.
            if (isWindow_Loaded)
            {
                e.Cancel = true;
                return;
            }

            // In Word start mode the data is saved through the service without asking; in every
            // other mode the answer to the security question decides whether closing goes on.
            if (HdbData.StartProgramMode == EnumDictionary.ProgramMode.Word)
            {
                (ApplicationServices.getSingletonService<ImbAECService>() as ImbAECService).Save();
            }
            else
            {
                e.Cancel = !loadSaveService.SecurityQuestion();
            }

            if (!e.Cancel)
            {
                // After a confirmed close, each registered plug-in is deactivated in list order.
                IPlugInService plugInService = ApplicationServices.GetInstance().GetService(typeof(IPlugInService)) as IPlugInService;
                if (plugInService != null && plugInService.List != null && plugInService.List.Count > 0)
                {
                    for (int i = 0; i < plugInService.List.Count; i++)
                    {
                        plugInService.List[i].PlugIn.DeActivate();
                    }
                }

                IOptionsService optionsService = ApplicationServices.GetInstance().GetService(typeof(IOptionsService)) as IOptionsService;
                // The position XML is stored only under the last-settings start type and is read
                // back by Window_Loaded on the next start.
                if (optionsService != null && optionsService.ProgramStartType.Value == EnumDictionary.ProgramStartType.LASTSETTINGS)
                {
                    IViewController view = ApplicationServices.GetInstance().GetService(typeof(IViewController)) as IViewController;
                    if (view?.Model is HDBPosition position)
                        Setting.SetValue("Options", "LastPosition", position.GetXML());
                }

                // Window settings are saved before ApplicationServices.Destroy, which runs last.
                SaveSettings();
                ApplicationServices.Destroy();
            }
        }
        #endregion

        protected void firePropertyChangedEvent(string propertyName)
        {
            // Raises the PropertyChanged event declared on this class, and only when a handler is
            // attached.
            if (this.PropertyChanged != null)
            {
                this.PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }

        public override void ModelPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            string strName = e.PropertyName;
            switch (strName)
            {
                default:
                    break;
            }
        }

        #region Application Settings

        private void InitSettings()
        {
            Window window = Application.Current.MainWindow;
            // Если значение настройки NULL, то окно отображается в максимизированом состоянии
            if (Setting.GetValue("MainForm", "WindowState", null) == null)
            {
                window.WindowState = WindowState.Maximized;
                return;
            }


            // A stored Minimized state opens as Normal, so the window never starts minimized;
            // Left, Top, Height and Width are then read for either state.
            WindowState ws = Setting.GetValue<WindowState>("MainForm", "WindowState", WindowState.Normal);
            switch (ws)
            {
                case WindowState.Normal:
                case WindowState.Minimized:
                    window.WindowState = WindowState.Normal;
                    break;
                case WindowState.Maximized:
                    window.WindowState = WindowState.Maximized;
                    break;
            }

            CultureInfo ci = Thread.CurrentThread.CurrentCulture;
            // SaveSettings writes the values with the invariant culture, so they are parsed with
            // it too, and the caller's culture is restored on every path. Left and Top are clamped
            // at zero, so a stored "-8" gives 0.
            Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;
            try
            {
                double lt = Math.Max(0.0, Convert.ToDouble(Setting.GetValue<string>("MainForm", "Left", "0")));
                double rt = Math.Max(0.0, Convert.ToDouble(Setting.GetValue<string>("MainForm", "Top", "0")));
                double ht = Convert.ToDouble(Setting.GetValue<string>("MainForm", "Height", "768"));
                double wt = Convert.ToDouble(Setting.GetValue<string>("MainForm", "Width", "1024"));
                // If any value exceeds Int32.MaxValue, all four are read again under the user's
                // culture and assigned without clamping.
                if (lt > Int32.MaxValue || rt > Int32.MaxValue || ht > Int32.MaxValue || wt > Int32.MaxValue)
                {
                    Thread.CurrentThread.CurrentCulture = ci;
                    window.Left = Convert.ToDouble(Setting.GetValue<string>("MainForm", "Left", "0"));
                    window.Top = Convert.ToDouble(Setting.GetValue<string>("MainForm", "Top", "0"));
                    window.Height = Convert.ToDouble(Setting.GetValue<string>("MainForm", "Height", "768"));
                    window.Width = Convert.ToDouble(Setting.GetValue<string>("MainForm", "Width", "1024"));
                }
                else
                {
                    window.Left = lt;
                    window.Top = rt;
                    window.Height = ht;
                    window.Width = wt;
                    Thread.CurrentThread.CurrentCulture = ci;
                }
            }
            catch (Exception)
            {
                // Any parse or assignment failure falls back to position 0, 0 and a size of 1024
                // by 768.
                window.Left = 0;
                window.Top = 0;
                window.Height = 768;
                window.Width = 1024;
                Thread.CurrentThread.CurrentCulture = ci;
            }
        }

        private void SaveSettings()
        {
            // Window settings are saved only when the program was started in Steel mode.
            if (SOLRITO.Project.HdbData.StartProgramMode != EnumDictionary.ProgramMode.Steel)
                return;

            Window window = Application.Current.MainWindow;
            // Position and size are stored only in the Normal state, so maximized bounds never
            // replace the last normal bounds. The "0" format rounds to whole numbers, so a width
            // of 1023.6 is stored as "1024".
            if (window.WindowState == WindowState.Normal)
            {
                CultureInfo ci = Thread.CurrentThread.CurrentCulture;
                Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;
                Setting.SetValue("MainForm", "Left", window.Left.ToString("0"));
                Setting.SetValue("MainForm", "Top", window.Top.ToString("0"));
                Setting.SetValue("MainForm", "Height", window.Height.ToString("0"));
                Setting.SetValue("MainForm", "Width", window.Width.ToString("0"));
                Thread.CurrentThread.CurrentCulture = ci;
            }
            // The window state is always stored, and Setting.Save writes all settings out.
            Setting.SetValue("MainForm", "WindowState", window.WindowState.ToString());
            Setting.Save();
        }

        #endregion
        #region project services
        /// <summary>
        /// Resolved once in the constructor and may be null; every use in this class checks it
        /// first.
        /// </summary>
        private IPrintingService Printing { get; }

        /// <summary>
        /// True only after a Calculated event; Cleared and arrangement changes set it false, and
        /// print, preview and image export start a calculation while it is false.
        /// </summary>
        private bool PrintCanExecute { get; set; } = false;
        /// <summary>
        /// Resolved once and null-checked wherever it is used; its events are subscribed in
        /// Window_Loaded.
        /// </summary>
        private ICalculationService Calculation { get; }
        #endregion
    }
}
