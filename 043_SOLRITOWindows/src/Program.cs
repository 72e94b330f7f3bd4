/*
 * Starts the application. It shows a wait window on its own UI thread and prepares settings,
 * registration and the database directory. It then builds the main window, initialises the
 * integration service for the current start mode, shows a splash screen and runs the main window.
 * In a local environment, or when the remote protocol is bypassed, the database lies in a Data
 * folder beside the executable. Otherwise a configuration file beside the executable, created
 * through a dialog if absent, supplies the user path that databases are copied to. Two handlers
 * catch unhandled exceptions, and both first add a stack log and the current position's XML to the
 * exception.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using SOLRITO.Contracts;
using EnumDictionary = SOLRITO.Contracts.EnumDictionary;
using SOLRITO.Project;
using SellaVia;
using SellaVia.Kernel;
using SOLRITO.Windows;
using SOLRITO.Windows.Commands;

using System.Threading;

using Citrix_TerminalServer_Config;
using System.Reflection;
using System.Windows.Input;
using System.Windows.Controls;
using System.Windows.Forms;
using System.IO;


using SellaVia.ExceptionHandling;

namespace SOLRITO.Windows
{
    public class Program : System.Windows.Application, IMain
    {
        /// <summary>
        /// Deserialised configuration; set only on the non-local path, where it supplies the user
        /// data path.
        /// </summary>
        private static cConfigData _Data = null;
        /// <summary>
        /// Looked up beside the executable; after the setup dialog returns OK, a file of this name
        /// is expected there.
        /// </summary>
        static private string _ConfigFileName = "Dalnono_config.cfg";

        private const string _programID = "BA9";
        private const string _genKey = "YOUR_GEN_KEY";

        /// <summary>
        /// The order of steps matters: the main window must exist before the services are first
        /// looked up, and Run blocks until the application ends.
        /// </summary>
        public void Main(string[] args)
        {
            // Registered first so that failures in every later start-up step are still written to
            // the exception file.
            AppDomain.CurrentDomain.UnhandledException += CurrentDomain_UnhandledException;

            // The wait window gets its own thread and dispatcher because the main thread stays
            // busy with start-up work and cannot pump its messages.
            Thread thread = new Thread(new ThreadStart(() =>
            {
                //create the wait window
                WaitWindow window = new WaitWindow();

                window.Show();

                // Closing the wait window shuts its dispatcher down, which ends Dispatcher.Run and
                // lets the thread finish.
                window.Closed += (sender2, e2) =>
                    window.Dispatcher.InvokeShutdown();

                //we start the dispatcher
                System.Windows.Threading.Dispatcher.Run();
            }));

            // WPF windows can only be created on single-threaded apartment threads.
            thread.SetApartmentState(ApartmentState.STA);

            // In EClipse mode the thread is created but never started, so neither a wait window
            // nor a splash screen appears.
            if (HdbData.StartProgramMode != EnumDictionary.ProgramMode.EClipse) thread.Start();

            // The wait cursor covers the configuration steps and is reset only after the
            // start-mode services are initialised.
            System.Windows.Input.Mouse.OverrideCursor = System.Windows.Input.Cursors.Wait;

            // The environment is compared against the literal "Local"; the property flag forces
            // the same branch.
            if (Environments.GetTypeOfRuntimeEnvironment().Equals("Local") || ProgramProperties.StartWithoutRemoteProtocol)
            {
                if (ProgramProperties.StartWithSettings)
                {
                    SellaVia.Setting.Load(string.Empty, "Default");
                }

                if (ProgramProperties.StartWithSoftReg)
                {
                    SellaVia.SoftReg.SRFactory.SoftReg(_programID, _genKey);
                }
                // For an executable in C:\App, the database directory becomes C:\App\Data.
                ProgramProperties.DatabaseDirectory = Path.Combine((new FileInfo(Assembly.GetExecutingAssembly().Location)).DirectoryName, @"Data");
            }
            else
            {
                // Path zur config-Datei in Start-Dir der Exe
                string _hostName = (new FileInfo(Assembly.GetExecutingAssembly().Location)).DirectoryName;

                // Stays empty when the dialog is cancelled, which skips all configuration reading
                // and leaves the database directory unset.
                string _ret = string.Empty;

                // ist in meinem Path die Citrix-cfg vorhanden?
                if (File.Exists(Path.Combine(_hostName, _ConfigFileName)))
                {
                    _ret = Path.Combine(_hostName, _ConfigFileName);
                }
                else
                {
                    // making the efforts to create an user defined config file
                    using (frmAdminConfigCustomDialog _ConfigForm = new frmAdminConfigCustomDialog(_programID, _genKey, false))
                    {
                        // open Win-Form to create a config file
                        // in my mode it's _alway_ a new file not an existing
                        if (_ConfigForm.ShowDialog() == DialogResult.OK)
                        {
                            // now there is a config file exists
                            _ret = Path.Combine(_hostName, _ConfigFileName);
                        }
                    }
                }

                // if a config file exists
                if (_ret != string.Empty)
                {
                    // check the readabelsto read the File
                    try
                    {
                        // Serializing config-data
                        _Data = cXML_Serializer.XMLDeSerialize<cConfigData>(_ret);

                        // A null result shows the message and ends the process with exit code 0.
                        if (_Data == null)
                        {
                            System.Windows.MessageBox.Show(string.Format("The configuration file in the application directory could not be read. This file should not be write protected. Please ask your system administrator", System.Environment.NewLine),
                                    "Error",
                                    System.Windows.MessageBoxButton.OK,
                                    System.Windows.MessageBoxImage.Hand);
                            System.Environment.Exit(0);
                        }

                        if (ProgramProperties.StartWithSettings)
                        {
                            // User settings are read from HDB.cfg inside the configured user path.
                            SellaVia.Setting.Load(System.IO.Path.Combine(_Data.Path_ConfigFileUser, @"HDB.cfg"), "Default");
                        }

                        // Datenbank kopieren, falls geänderts, Path ist in der config-Datei gelistet
                        Environments.CopyDatabases(_Data.Path_ConfigFileUser);

                        // einstellen des Client-DB-Path für den Programmstart
                        ProgramProperties.DatabaseDirectory = _Data.Path_ConfigFileUser;
                    }
                    catch (Exception ex)
                    {
                        // Any exception while reading the file or copying databases also ends the
                        // process, after showing the exception message.
                        System.Windows.MessageBox.Show(string.Format("Access to Citrix configuration file failed:\n{0}", ex.Message),
                            "Error",
                            System.Windows.MessageBoxButton.OK,
                            System.Windows.MessageBoxImage.Hand);
                        System.Environment.Exit(0);
                    }
                }
            }
            
            // The main window comes first: the services, made at the first look-up, hand it to
            // the 3D view. The ribbon host (047, HDB.Windows.Host) is the main window where it lies
            // beside the program: it holds the ribbon, the docking layouts and the themes.
            Type hostWindow = Type.GetType("SOLRITO.Windows.Host.MainWindow, HDB.Windows.Host");
            // Type.GetType returns null when the host type cannot be found, so the program falls
            // back to its own MainWindow.
            Window mainWindow = hostWindow != null ? (Window)Activator.CreateInstance(hostWindow) : new SOLRITO.Windows.MainWindow();

            ImbAECService aecService;

            if (HdbData.StartProgramMode == EnumDictionary.ProgramMode.EClipse)
            {
                aecService = ApplicationServices.getSingletonService<ImbAECService>();

                // The culture reported by the service after Init is applied through the
                // culture-change command.
                aecService.Init(args);

                CommandProvider.cmdCultureChange.Execute(aecService.Culture);
            }
            else if (HdbData.StartProgramMode == EnumDictionary.ProgramMode.RIB)
            {
                IRibService ribService = ApplicationServices.getSingletonService<IRibService>();
                
                // RIB mode only initialises its service with the arguments; other modes initialise
                // neither service.
                ribService.Init(args);
            }

            System.Windows.Input.Mouse.OverrideCursor = (System.Windows.Input.Cursor)null;
            SOLRITO.Windows.Pages.SplashScreen.SplashScreenWindow splashScreenWindow = null;
            // Outside EClipse mode, the splash screen takes over from the wait window and is shown
            // modally before the main window.
            if (HdbData.StartProgramMode != EnumDictionary.ProgramMode.EClipse)
            {
                splashScreenWindow = new SOLRITO.Windows.Pages.SplashScreen.SplashScreenWindow();
                thread.Abort();
                splashScreenWindow.ShowDialog();
            }

            // In EClipse mode splashScreenWindow stays null, so the mode test must come first; the
            // short-circuit then skips reading Aborted.
            if (HdbData.StartProgramMode == EnumDictionary.ProgramMode.EClipse || splashScreenWindow.Aborted == false)
            {
                mainWindow.Show();
                // Run starts the main dispatcher loop and returns only when the application shuts
                // down; an aborted splash screen makes Main return without showing the main
                // window.
                Run();
            }
        }

        protected override void OnStartup(StartupEventArgs e)
        {
            // With this class handler, every TextBox in the application selects all its text when
            // it gets focus.
            EventManager.RegisterClassHandler(typeof(System.Windows.Controls.TextBox), UIElement.GotFocusEvent,
                new RoutedEventHandler(TextBox_GotFocus));

            // Exceptions thrown on the UI dispatcher are reported here, with the error form,
            // before any domain-level handling.
            Current.DispatcherUnhandledException += new System.Windows.Threading.DispatcherUnhandledExceptionEventHandler(Current_DispatcherUnhandledException);

            base.OnStartup(e);
        }

        void CurrentDomain_UnhandledException(object sender, UnhandledExceptionEventArgs e)
        {
            AddDataToException(e.ExceptionObject as Exception);            
            ExceptionInfo inf = new ExceptionInfo(e.ExceptionObject as Exception);
            // Resolves to "HDB - ExceptionInfo.xml" in the user's documents folder.
            string expFile = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), string.Format("{0} - ExceptionInfo.xml", "HDB"));
            inf.Save(expFile);
        }

        private void TextBox_GotFocus(object sender, RoutedEventArgs e)
        {
            (sender as System.Windows.Controls.TextBox).SelectAll();
        }

        void Current_DispatcherUnhandledException(object sender, System.Windows.Threading.DispatcherUnhandledExceptionEventArgs e)
        {



            // Saves a restoration of the data root first; any failure is swallowed so the error
            // form still appears.
            try
            {
                ApplicationServices.getSingletonService<IDataElementService>().Root.SaveRestoration();
            }
            catch
            {
            }

            AddDataToException(e.Exception);

            // The form is shown modally with restart, report and debug options enabled.
            frmExceptionInfo frmExp = null;
            frmExp = new frmExceptionInfo(new ExceptionInfo(e.Exception)){
                UnhandledException = true,
                ShowAppRestartCheckBox = true,
                ShowReportErrorLabel = true,
                ShowDebugButton = true};

            frmExp.ShowDialog();
        }

        /// <summary>
        /// Adds a customised stack log and the current position's data XML to the exception's Data
        /// dictionary. Any failure, such as a null exception, a missing service or a key already
        /// present, is swallowed, so the exception may carry only part of this data.
        /// </summary>
        void AddDataToException(Exception ex)
        {
            try
            {
                ex.Data.Add("Stack", SellaVia.Log.Logger.CurrentStackCustomizedLog());

                HDBPosition structurePostion = ApplicationServices.getSingletonService<ViewController>().Model as HDBPosition;
                string posDataXML = ApplicationServices.getSingletonService<IDataElementService>().Root.GetDataXML(structurePostion);
                System.Xml.Linq.XDocument dataStackAPD = new System.Xml.Linq.XDocument();
                // Parsing the XML and writing it back without formatting stores the position data
                // as one line.
                dataStackAPD.Add(System.Xml.Linq.XElement.Parse(posDataXML));

                ex.Data.Add("Position", dataStackAPD.ToString(System.Xml.Linq.SaveOptions.DisableFormatting));
            }
            catch
            {
            }
        }
    }
}
